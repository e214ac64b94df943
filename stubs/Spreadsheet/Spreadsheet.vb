' Stand-in for the spreadsheet application that the activation app drives: a plain in-memory
' workbook with only the members the app calls. On creation it opens the workbook listed in the
' text file that SPREADSHEET_WORKBOOK names (one worksheet name a line); unset, no workbook is open.
Imports System.Runtime.InteropServices

Namespace SpreadsheetHost

    <ProgId("Excel.Application")>
    Public Class Application

        Public Property ActiveWorkbook As Workbook
        Public Property ScreenUpdating As Boolean = True

        Public Sub New()
            Dim path = Environment.GetEnvironmentVariable("SPREADSHEET_WORKBOOK")
            If Not String.IsNullOrEmpty(path) Then
                ActiveWorkbook = New Workbook(IO.Path.GetFileName(path), IO.File.ReadAllLines(path))
            End If
        End Sub

        ''' <summary>Returns at once as if the user cancelled.</summary>
        Public Function InputBox(prompt As Object) As Object
            Return False
        End Function

    End Class

    Public Class Workbook

        Public ReadOnly Property Name As String
        Public ReadOnly Property Worksheets As Sheets
        Public Property ActiveSheet As Worksheet

        Public Sub New(name As String, sheetNames As IEnumerable(Of String))
            Me.Name = name
            Worksheets = New Sheets(Me)
            For Each sheetName In sheetNames
                If sheetName.Trim() <> "" Then Worksheets.Items.Add(New Worksheet(Me, sheetName.Trim()))
            Next
            If Worksheets.Items.Count > 0 Then ActiveSheet = Worksheets.Items(0)
        End Sub

    End Class

    Public Class Sheets
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of Worksheet)
        Private ReadOnly _parent As Workbook

        Public Sub New(parent As Workbook)
            _parent = parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>A worksheet by its 1-based index or by its name.</summary>
        Default Public ReadOnly Property Item(index As Object) As Worksheet
            Get
                If TypeOf index Is String Then
                    Dim found = Items.Find(Function(sheet) String.Equals(sheet.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New ArgumentException("No worksheet named " & CStr(index) & ".")
                    Return found
                End If
                Return Items(CInt(index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function

    End Class

    Public Class Worksheet

        Private ReadOnly _parent As Workbook

        Public ReadOnly Property Name As String

        Public Sub New(parent As Workbook, name As String)
            _parent = parent
            Me.Name = name
        End Sub

        Public Sub Activate()
            _parent.ActiveSheet = Me
        End Sub

        ''' <summary>Moves this worksheet in front of Before, or right after After.</summary>
        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim items = _parent.Worksheets.Items
            If Before Is Me OrElse After Is Me Then Return
            items.Remove(Me)
            If Before IsNot Nothing Then
                items.Insert(items.IndexOf(DirectCast(Before, Worksheet)), Me)
            Else
                items.Insert(items.IndexOf(DirectCast(After, Worksheet)) + 1, Me)
            End If
        End Sub

        ''' <summary>The worksheet that the name stands for, or Nothing.</summary>
        Public Function Evaluate(Name As Object) As Object
            Return _parent.Worksheets.Items.Find(Function(sheet) sheet.Name = CStr(Name))
        End Function

    End Class

End Namespace
