' Stores a file's name, version text and raw contents as one row of the Files table, mapped with
' NHibernate by code. The caller chooses the string key, and the contents are kept as a binary
' large object.
Imports ixdeMex.Launcher.Services
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Imports NHibernate

Namespace ixdeMex.Launcher.Services
    Public Class FileCache

        Public Overridable Property ID() As String
        Public Overridable Property FileName() As String
        Public Overridable Property Version() As String
        Public Overridable Property Data() As Byte()

    End Class

    Public Class FileCacheMapping
        Inherits ClassMapping(Of FileCache)

        Public Sub New()
            Me.Table("Files")

            Me.Id(Function(x As FileCache) x.ID, Sub(x)
                                                     ' With the Assigned generator, NHibernate never
                                                     ' creates keys. ID must be set before saving, and
                                                     ' two files given the same ID refer to the same row.
                                                     x.Generator(Generators.Assigned)
                                                 End Sub)
            Me.Property(Function(x As FileCache) x.FileName)
            Me.Property(Function(x As FileCache) x.Version)
            Me.Property(Function(x As FileCache) x.Data, Sub(x)
                                                             ' BinaryBlob makes NHibernate treat the byte array
                                                             ' as a large object column, read and written whole.
                                                             x.Type(NHibernateUtil.BinaryBlob)
                                                         End Sub)
        End Sub

    End Class
End Namespace
