Imports System
Imports System.Collections.Generic

Namespace Validation

    ''' <summary>
    ''' represents an errors collector
    ''' </summary>
    Public Interface IErrorManager

        ' getter -------------------------------------------------------------------------------------------------------

        ''' <summary>
        ''' gets a value indicating whether the entity has errors.
        ''' </summary>
        ReadOnly Property HasErrors As Boolean

        ''' <summary>
        ''' gets error messages for the property with the given name
        ''' </summary>
        ''' <param name="propertyName">name of the property or null to get all errors of the object</param>
        ''' <returns> IEnumerable strings containing error messages</returns>
        Function GetErrors(propertyName As String) As IEnumerable

        ' setter -------------------------------------------------------------------------------------------------------

        ''' <summary>
        ''' sets one or more error messages for a property of a given name.
        ''' </summary>
        ''' <param name="propertyName">name of the property</param>
        ''' <param name="errors">error messages</param>
        Sub SetErrors(propertyName As String, errors As IEnumerable(Of String))

        ''' <summary>
        ''' clears all errors of a property of a given name.
        ''' </summary>
        ''' <param name="propertyName">The name of the property.</param>
        Sub ClearErrors(propertyName As String)

    End Interface

End Namespace
