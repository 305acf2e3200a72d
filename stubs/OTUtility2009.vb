' Stand-in for the database members of the maker's utility library OTUtility2009, which is not to be
' had: its ADO wrapper, INI reader and SQL helpers. The Jet/Access database that the callers name in
' a Jet OLE DB connection string is kept as an SQLite file at the same path (Mono.Data.Sqlite).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace OTUtility2009

    ''' <summary>
    ''' A connection to the database file named by "Data Source=" at the end of the connection string.
    ''' The Jet SQL that the library sends is turned into SQLite's where the two differ.
    ''' </summary>
    Public Class CADOConnection
        Private moConn As SqliteConnection

        Public Sub New(ByVal sConnectionString As String)
            Dim nPos As Integer = sConnectionString.LastIndexOf("Data Source=", StringComparison.OrdinalIgnoreCase)
            moConn = New SqliteConnection("Data Source=" & sConnectionString.Substring(nPos + 12) & ";Version=3")
        End Sub

        Public Sub Open()
            moConn.Open()
        End Sub

        Public Sub Close()
            moConn.Close()
        End Sub

        Public Sub Dispose()
            moConn.Dispose()
        End Sub

        Public Function TableExists(ByVal sTable As String) As Boolean
            Using oCmd As New SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @name COLLATE NOCASE", moConn)
                oCmd.Parameters.AddWithValue("@name", sTable)
                Return CLng(oCmd.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>
        ''' Errors reach the caller, as a refused insert or a bad statement does in ADO.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal sSql As String) As Integer
            Using oCmd As New SqliteCommand(ToSQLite(sSql), moConn)
                Return oCmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Returns Nothing when the query fails, for example on a missing table.
        ''' </summary>
        Public Function GetDataTable(ByVal sSql As String, ByVal sTableName As String) As DataTable
            Dim dtTable As New DataTable(sTableName)
            Try
                Using oAdapter As New SqliteDataAdapter(ToSQLite(sSql), moConn)
                    oAdapter.Fill(dtTable)
                End Using
                Return dtTable
            Catch ex As SqliteException
                dtTable.Dispose()
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Jet's #MM/dd/yyyy HH:mm:ss# literals become the text that Mono.Data.Sqlite stores for a
        ''' DateTime parameter, and a composite primary key added by ALTER TABLE becomes a unique
        ''' index named after its table and constraint.
        ''' </summary>
        Private Shared Function ToSQLite(ByVal sSql As String) As String
            sSql = Regex.Replace(sSql, "#(\d{2})/(\d{2})/(\d{4}) (\d{2}:\d{2}:\d{2})#", "'$3-$1-$2 $4'")
            Return Regex.Replace(sSql, "^ALTER TABLE \[([^\]]+)\] ADD CONSTRAINT (\w+) PRIMARY KEY (\(.*\))$", _
                                 "CREATE UNIQUE INDEX [$1_$2] ON [$1] $3", RegexOptions.IgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' The settings that the host stores for a network block, read from the text file
    ''' &lt;name&gt;.ini beside the database file: [Section] headers and Key=Value lines.
    ''' </summary>
    Public Class CIni
        Private msFile As String

        Public Sub New(ByVal sDatabaseFile As String, ByVal sName As String)
            msFile = IO.Path.Combine(IO.Path.GetDirectoryName(sDatabaseFile), sName & ".ini")
        End Sub

        ''' <summary>
        ''' Returns the value as the default's type, or the default when the file, section or key is
        ''' missing or the value doesn't convert.
        ''' </summary>
        Public Function LoadData(ByVal sSection As String, ByVal sKey As String, ByVal vDefault As Object) As Object
            Dim sCurrent As String = ""
            Dim nPos As Integer

            If Not IO.File.Exists(msFile) Then Return vDefault
            For Each sLine As String In IO.File.ReadAllLines(msFile)
                sLine = sLine.Trim()
                nPos = sLine.IndexOf("="c)
                If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                    sCurrent = sLine.Substring(1, sLine.Length - 2)
                ElseIf nPos > 0 AndAlso String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso _
                       String.Equals(sLine.Substring(0, nPos).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then
                    Try
                        Return Convert.ChangeType(sLine.Substring(nPos + 1).Trim(), vDefault.GetType(), CultureInfo.InvariantCulture)
                    Catch ex As FormatException
                        Return vDefault
                    End Try
                End If
            Next
            Return vDefault
        End Function

        Public Sub Dispose()
        End Sub
    End Class

    Public Module modUtility
        ''' <summary>
        ''' Doubles single quotes for a literal in SQL text.
        ''' </summary>
        Public Function SQLFixup(ByVal sText As String) As String
            Return Replace(sText, "'", "''")
        End Function

        ''' <summary>
        ''' US month/day/year with the time, whatever the machine's culture.
        ''' </summary>
        Public Function DateFormatToUS(ByVal dDate As Date) As String
            Return dDate.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Module

    Public Module modDBUtils
        Public goDBEngine As New dao.DBEngine

        ''' <summary>
        ''' A number with '.' as the decimal point, whatever the culture, and every digit needed to
        ''' read the same value back.
        ''' </summary>
        Public Function NumericToUS(ByVal fValue As Double) As String
            Return fValue.ToString("G17", CultureInfo.InvariantCulture)
        End Function
    End Module

End Namespace
