' Stand-in for the Jet OLE DB provider's dBase driver, which exists only on Windows. The build
' compiles this folder into the program elsewhere, where System.Data's OleDb classes throw
' NotImplementedException. It holds only what FrmUtama calls: a connection whose Data Source folder
' is the database, and an adapter that runs one SELECT over dBase III files (each DBF file a table)
' with one LEFT [OUTER] JOIN ... ON a.x = b.y.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String = ""

        ''' <summary>The folder named by "Data Source=" in the connection string.</summary>
        Friend ReadOnly Property DataSource As String
            Get
                For Each sPart As String In ConnectionString.Split(";"c)
                    Dim iPos As Integer = sPart.IndexOf("="c)
                    If iPos > 0 AndAlso String.Compare(sPart.Substring(0, iPos).Trim(), "Data Source", True) = 0 Then
                        Return sPart.Substring(iPos + 1).Trim()
                    End If
                Next
                Throw New InvalidOperationException("The connection string names no Data Source.")
            End Get
        End Property

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter

        Private Shared ReadOnly oQuery As New Regex(
            "^\s*SELECT\s+(?<cols>.+?)\s+FROM\s+(?<lt>\w+)\s+(?:AS\s+)?(?<la>\w+)" &
            "\s+LEFT\s+(?:OUTER\s+)?JOIN\s+(?<rt>\w+)\s+(?:AS\s+)?(?<ra>\w+)\s+ON\s+(?<a1>\w+)\.(?<c1>\w+)\s*=\s*(?<a2>\w+)\.(?<c2>\w+)\s*$",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Private ReadOnly sSelect As String
        Private ReadOnly oConnection As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            sSelect = selectCommandText
            oConnection = selectConnection
        End Sub

        ''' <summary>Runs the query and adds its rows to a new table of the data set.</summary>
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Dim oMatch As Match = oQuery.Match(sSelect)
            If Not oMatch.Success Then
                Throw New InvalidOperationException("Syntax error in query: " & sSelect)
            End If
            Dim sFolder As String = oConnection.DataSource
            Dim oTables As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
            Dim sLeft As String = oMatch.Groups("la").Value
            oTables(sLeft) = ReadDbf(sFolder, oMatch.Groups("lt").Value)
            Dim sRight As String = oMatch.Groups("ra").Value
            oTables(sRight) = ReadDbf(sFolder, oMatch.Groups("rt").Value)
            ' The ON clause may name the two sides in either order.
            Dim bLeftFirst As Boolean = String.Compare(oMatch.Groups("a1").Value, sLeft, True) = 0
            Dim sLeftKey As String = oMatch.Groups(If(bLeftFirst, "c1", "c2")).Value
            Dim sRightKey As String = oMatch.Groups(If(bLeftFirst, "c2", "c1")).Value
            CheckColumn(oTables, sRight, sRightKey)
            CheckColumn(oTables, sLeft, sLeftKey)

            ' The select list: alias-qualified columns, named in the result by the column alone.
            Dim oResult As New DataTable("Table")
            Dim aAlias As New List(Of String), aColumn As New List(Of String)
            For Each sItem As String In oMatch.Groups("cols").Value.Split(","c)
                Dim aParts() As String = sItem.Trim().Split("."c)
                If aParts.Length <> 2 OrElse Not oTables.ContainsKey(aParts(0)) Then
                    Throw New InvalidOperationException("Unknown column in select list: " & sItem.Trim())
                End If
                CheckColumn(oTables, aParts(0), aParts(1))
                aAlias.Add(aParts(0))
                aColumn.Add(aParts(1))
                oResult.Columns.Add(aParts(1), oTables(aParts(0)).Columns(aParts(1)).DataType)
            Next

            For Each oLeftRow As DataRow In oTables(sLeft).Rows
                Dim aMatches As New List(Of DataRow)
                Dim oKey As Object = oLeftRow(sLeftKey)
                For Each oRightRow As DataRow In oTables(sRight).Rows
                    If oKey IsNot DBNull.Value AndAlso oKey.Equals(oRightRow(sRightKey)) Then
                        aMatches.Add(oRightRow)
                    End If
                Next
                ' A left row with no match is kept once, with DBNull in the right table's columns.
                If aMatches.Count = 0 Then aMatches.Add(Nothing)
                For Each oRightRow As DataRow In aMatches
                    Dim aValues(aColumn.Count - 1) As Object
                    For i As Integer = 0 To aColumn.Count - 1
                        Dim oSource As DataRow = If(String.Compare(aAlias(i), sLeft, True) = 0, oLeftRow, oRightRow)
                        aValues(i) = If(oSource Is Nothing, DBNull.Value, oSource(aColumn(i)))
                    Next
                    oResult.Rows.Add(aValues)
                Next
            Next
            dataSet.Tables.Add(oResult)
            Return oResult.Rows.Count
        End Function

        Private Shared Sub CheckColumn(ByVal oTables As Dictionary(Of String, DataTable), ByVal sAlias As String, ByVal sColumn As String)
            If Not oTables(sAlias).Columns.Contains(sColumn) Then
                Throw New InvalidOperationException("No column " & sColumn & " in table " & oTables(sAlias).TableName)
            End If
        End Sub

        ''' <summary>
        ''' Reads a dBase III table, the file sTable.DBF of the folder (names found without regard to
        ''' case). C is text without trailing blanks, N and F numbers, D dates; an all-blank value is
        ''' DBNull and a deleted record is skipped.
        ''' </summary>
        Private Shared Function ReadDbf(ByVal sFolder As String, ByVal sTable As String) As DataTable
            Dim sFile As String = Nothing
            For Each sCandidate As String In Directory.GetFiles(sFolder)
                If String.Compare(Path.GetFileName(sCandidate), sTable & ".DBF", True) = 0 Then sFile = sCandidate
            Next
            If sFile Is Nothing Then
                Throw New FileNotFoundException("The table " & sTable & " does not exist in " & sFolder)
            End If

            Dim aData() As Byte = File.ReadAllBytes(sFile)
            Dim nRecords As Integer = BitConverter.ToInt32(aData, 4)
            Dim nHeader As Integer = BitConverter.ToInt16(aData, 8)
            Dim nRecordLength As Integer = BitConverter.ToInt16(aData, 10)
            Dim oText As Encoding = Encoding.GetEncoding(28591)
            Dim oTable As New DataTable(sTable)
            Dim aTypes As New List(Of Char), aOffsets As New List(Of Integer), aLengths As New List(Of Integer)
            Dim nOffset As Integer = 1
            Dim iField As Integer = 32
            Do While iField + 32 <= nHeader AndAlso aData(iField) <> &HD
                Dim sName As String = oText.GetString(aData, iField, 11).Split(ChrW(0))(0).Trim()
                Dim cFieldType As Char = ChrW(aData(iField + 11))
                aTypes.Add(cFieldType)
                aOffsets.Add(nOffset)
                aLengths.Add(aData(iField + 16))
                nOffset += aData(iField + 16)
                Select Case cFieldType
                    Case "N"c, "F"c : oTable.Columns.Add(sName, GetType(Double))
                    Case "D"c : oTable.Columns.Add(sName, GetType(DateTime))
                    Case Else : oTable.Columns.Add(sName, GetType(String))
                End Select
                iField += 32
            Loop

            For iRecord As Integer = 0 To nRecords - 1
                Dim nStart As Integer = nHeader + iRecord * nRecordLength
                If nStart + nRecordLength > aData.Length Then Exit For
                If aData(nStart) = AscW("*"c) Then Continue For
                Dim aValues(aTypes.Count - 1) As Object
                For i As Integer = 0 To aTypes.Count - 1
                    Dim sValue As String = oText.GetString(aData, nStart + aOffsets(i), aLengths(i)).TrimEnd(" "c, ChrW(0))
                    If sValue.Trim() = "" Then
                        aValues(i) = DBNull.Value
                    ElseIf aTypes(i) = "N"c OrElse aTypes(i) = "F"c Then
                        aValues(i) = Double.Parse(sValue.Trim(), CultureInfo.InvariantCulture)
                    ElseIf aTypes(i) = "D"c Then
                        aValues(i) = DateTime.ParseExact(sValue.Trim(), "yyyyMMdd", CultureInfo.InvariantCulture)
                    Else
                        aValues(i) = sValue
                    End If
                Next
                oTable.Rows.Add(aValues)
            Next
            Return oTable
        End Function
    End Class

End Namespace
