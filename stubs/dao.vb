' Stand-in for COM DAO, which does not exist here. The library only reads when a table was last
' updated; SQLite keeps no time per table, so that is the database file's last write time.
Namespace dao

    Public Class DBEngine
        Public Function OpenDatabase(ByVal sPath As String, ByVal bExclusive As Boolean, ByVal bReadOnly As Boolean) As Database
            Return New Database(sPath)
        End Function
    End Class

    Public Class Database
        Private msPath As String

        Friend Sub New(ByVal sPath As String)
            msPath = sPath
        End Sub

        Public ReadOnly Property TableDefs(ByVal sName As String) As TableDef
            Get
                Return New TableDef(IO.File.GetLastWriteTime(msPath))
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

    Public Class TableDef
        Public ReadOnly LastUpdated As Date

        Friend Sub New(ByVal dLastUpdated As Date)
            LastUpdated = dLastUpdated
        End Sub
    End Class

End Namespace
