Imports System.ComponentModel

Namespace Core

    Public Class NotifyPropertyChanged
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Invoked when this object requires to notify a property has been changed
        ''' </summary>
        ''' <param name="propertyName"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The property name is passed on as given and is not checked here.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Tests whether the given property name is valid for the current object. 
        ''' If the property name is invalid, will throw a [Conditional:DEBUG] Exception.
        ''' </summary>
        ''' <param name="propertyName"></param>
        ''' <remarks></remarks>
        <Conditional("DEBUG"), DebuggerStepThrough()> _
        Public Sub VerifyPropertyName(ByVal propertyName As String)
            ' TypeDescriptor looks at the properties of the runtime type, so properties declared
            ' in subclasses count.
            If TypeDescriptor.GetProperties(Me)(propertyName) Is Nothing Then
                Dim msg As String = "Invalid property name: " & propertyName
                If Me.ThrowOnInvalidPropertyName Then
                    Throw New Exception(msg)
                End If
            End If
        End Sub

        ''' <summary>
        ''' If True, will throw an Exception when an invalid property name is given to RaisePropertyChanged(). Ideally, should be True during Debugging, so as to easily catch the error by simply looking at a Call Stack.
        ''' If False, will not throw an Exception upon invalid property name, and will continue the execution of the calling code.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Property ThrowOnInvalidPropertyName As Boolean

    End Class

End Namespace
