Imports ixdeMex.Launcher.Services
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Imports NHibernate

Namespace ixdeMex.Launcher.Services
    ''' <summary>
    ''' Properties are Overridable so NHibernate can subclass the entity for lazy-loading proxies; a
    ''' non-overridable member would make proxy validation fail.
    ''' </summary>
    Public Class ErrorMessage

        Public Overridable Property ID As Long
        Public Overridable Property Created As DateTime
        Public Overridable Property Message As String

    End Class

    ''' <summary>
    ''' Maps ErrorMessage onto the ErrorMessage table through NHibernate's mapping-by-code API.
    ''' </summary>
    Public Class ErrorMessageMapping
        Inherits ClassMapping(Of ErrorMessage)

        Public Sub New()
            Me.Table("ErrorMessage")

            ' The database assigns the key on insert, so ID stays zero until the message has been
            ' saved.
            Me.Id(Function(x As ErrorMessage) x.ID, Sub(x)
                                                        x.Generator(Generators.Identity)
                                                    End Sub)
            ' With no column given, each property maps to a column of the same name.
            Me.Property(Function(x As ErrorMessage) x.Created)
            Me.Property(Function(x As ErrorMessage) x.Message)
        End Sub

    End Class
End Namespace
