Imports ixdeMex.Framework.Core.MVVM

Namespace ixdeMex.Launcher.Services
Public Class PageFactory
    Implements IPageFactory

    ''' <summary>
    ''' Makes an instance for a given page type; Create casts whatever it returns to PageViewModel.
    ''' </summary>
    Private ReadOnly _Factory As Func(Of Type, Object)

    Sub New(factory As Func(Of Type, Object))
        If (factory Is Nothing) Then Throw New ArgumentNullException("factory")
        _Factory = factory
    End Sub

    Public Function Create(pageType As Type) As PageViewModel Implements IPageFactory.Create
        ' The Object result is converted to PageViewModel on return, so a delegate that returns
        ' some other type makes this throw InvalidCastException.
        Return _Factory.Invoke(pageType)
    End Function
End Class
End Namespace
