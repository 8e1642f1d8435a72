' Stand-in for Microsoft Word, which these machines lack: only the members frmDOC calls. Each
' document keeps what the program puts into it; when Word is made visible, every document is
' written as plain text to DocumentN.txt in the working folder, a table's rows as tab-separated
' lines.

Public Enum WdCollapseDirection
    wdCollapseEnd = 0
    wdCollapseStart = 1
End Enum

Public Class Application
    Public ReadOnly Documents As New Documents

    Public WriteOnly Property Visible() As Boolean
        Set(ByVal Value As Boolean)
            If Not Value Then Exit Property
            Dim i As Integer
            For i = 1 To Documents.Items.Count
                IO.File.WriteAllText(IO.Path.Combine(CurDir(), "Document" & i & ".txt"), Documents.Items(i - 1).ToString())
            Next
        End Set
    End Property
End Class

Public Class Documents
    Friend ReadOnly Items As New ArrayList

    Public Function Add() As Document
        Add = New Document
        Items.Add(Add)
    End Function
End Class

Public Class Document
    ' Text pieces and tables in document order.
    Friend ReadOnly Items As New ArrayList
    Public ReadOnly Tables As New Tables(Me)

    Public ReadOnly Property Content() As Range
        Get
            Return New Range(Me)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim strBuf As String = ""
        Dim objItem As Object
        For Each objItem In Items
            strBuf &= objItem.ToString()
        Next
        Return Replace(strBuf, vbCr, vbLf)
    End Function
End Class

Public Class Range
    Private ReadOnly Doc As Document
    ' The text of a table cell; a document's range has none of its own.
    Public Text As String = ""

    Friend Sub New(ByVal inDoc As Document)
        Doc = inDoc
    End Sub

    Public Sub InsertAfter(ByVal Text As String)
        If Doc Is Nothing Then Me.Text &= Text Else Doc.Items.Add(Text)
    End Sub

    ' What is added always goes to the document's end, where a collapsed range stands.
    Public Sub Collapse(Optional ByVal Direction As WdCollapseDirection = WdCollapseDirection.wdCollapseStart)
    End Sub
End Class

Public Class Tables
    Private ReadOnly Doc As Document

    Friend Sub New(ByVal inDoc As Document)
        Doc = inDoc
    End Sub

    Public Function Add(ByVal Range As Range, ByVal NumRows As Integer, ByVal NumColumns As Integer) As Table
        Add = New Table(NumRows, NumColumns)
        Doc.Items.Add(Add)
    End Function
End Class

Public Class Table
    Public ReadOnly Rows As New Rows

    Friend Sub New(ByVal NumRows As Integer, ByVal NumColumns As Integer)
        Rows.Columns = NumColumns
        Dim i As Integer
        For i = 1 To NumRows
            Rows.Add()
        Next
    End Sub

    Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
        Return Rows.Items(Row - 1)(Column - 1)
    End Function

    Public Overrides Function ToString() As String
        Dim strBuf As String = ""
        Dim aryRow As Cell()
        For Each aryRow In Rows.Items
            strBuf &= Join(Array.ConvertAll(aryRow, Function(objCell) objCell.Range.Text), vbTab) & vbLf
        Next
        Return strBuf
    End Function
End Class

Public Class Rows
    Friend ReadOnly Items As New ArrayList
    Friend Columns As Integer

    Public ReadOnly Property Count() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Sub Add()
        Dim aryRow(Columns - 1) As Cell
        Dim i As Integer
        For i = 0 To Columns - 1
            aryRow(i) = New Cell
        Next
        Items.Add(aryRow)
    End Sub
End Class

Public Class Cell
    Public ReadOnly Range As New Range(Nothing)
End Class
