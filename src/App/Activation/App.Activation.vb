' Derives a machine fingerprint from selected WMI hardware properties, checks a license file
' beside the executable against a signature of that fingerprint, and supplies helpers for listing
' windows and driving a running COM automation server. ReadLicenseFile calls ComputeFingerprint,
' then compares the file's signature prefix with ComputeSignature of that fingerprint before
' decoding the rest of the file. ComAutomationRunner gets its application and workbook through the
' ComObjects module, whose fields keep the last objects fetched. Start must succeed before
' FillListBox or ProcessSelection is used, because only its success path creates the automator
' they call.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace App.Activation

    ''' <summary>
    ''' Orders strings by their integer fallback keys when both share the same MainForm.ExtractKey
    ''' value, and by String.Compare otherwise; for example, with equal keys and fallback keys 2 and
    ''' 10 the result is -1, although a text comparison would put "10" first.
    ''' </summary>
    Public Class NaturalStringComparer
        Implements IComparer(Of String)

        Public Function Compare(x As String, y As String) As Integer _
            Implements IComparer(Of String).Compare

            Dim keyX As String = MainForm.ExtractKey(x)
            Dim keyY As String = MainForm.ExtractKey(y)

            Dim numX, numY As Integer
            ' Both TryParse calls must succeed; if either fails, the numbers are ignored and the
            ' plain comparison below decides.
            If keyX = keyY AndAlso Integer.TryParse(MainForm.ExtractFallbackKey(x), numX) AndAlso Integer.TryParse(MainForm.ExtractFallbackKey(y), numY) Then

                If numX < numY Then Return -1
                If numX = numY Then Return 0
                If numX > numY Then Return 1

            End If

            ' Culture-sensitive comparison of the whole strings, reached when the keys differ or a
            ' fallback key is not an integer.
            Return String.Compare(x, y)

        End Function

    End Class

    ''' <summary>
    ''' Shared state only: the Enabled flags choose which WMI values feed the fingerprint, so they
    ''' must be set before ComputeFingerprint or ReadLicenseFile runs, and changing any of them
    ''' changes the resulting hash.
    ''' </summary>
    Public Class MachineFingerprint

        ''' <summary>
        ''' Rebuilt on every ComputeFingerprint call; Dictionary.Add throws if two enabled entries
        ''' resolve to the same key.
        ''' </summary>
        Private Shared _hardwareValues As Dictionary(Of String, String)

        ''' <summary>
        ''' MapDigits indexes this by a single decimal digit, so it needs at least ten
        ''' comma-separated entries for every digit to resolve.
        ''' </summary>
        Private Shared _digitTable As String() = LoadDigitTable()

        Public Shared FileExtension As String = Localization.StringResources.GetString87()
        Public Shared FileName As String = Localization.StringResources.GetString67()
        ''' <summary>
        ''' By default processor, board, memory and OS values are used; the other sources are off.
        ''' </summary>
        Public Shared ProcessorEnabled As Boolean = True
        Public Shared BoardEnabled As Boolean = True
        Public Shared BiosEnabled As Boolean = False
        Public Shared DiskEnabled As Boolean = False
        Public Shared NetworkEnabled As Boolean = False
        Public Shared VideoEnabled As Boolean = False
        Public Shared MemoryEnabled As Boolean = True
        Public Shared SoundEnabled As Boolean = False
        Public Shared OsEnabled As Boolean = True


        ''' <summary>
        ''' Splits the resource text on commas after one replacement; the entries are used as they
        ''' are, with no trimming.
        ''' </summary>
        Private Shared Function LoadDigitTable() As String()
            Dim source As String = Resources2.GetResourceString()
            Dim cleaned = source.Replace(Localization.StringResources.GetString88(), Localization.StringResources.GetString89())
            Return cleaned.Split(","c)
        End Function


        ''' <summary>
        ''' Collects the file name plus each enabled hardware property, strips every value down to
        ''' upper-case letters and digits, joins them, hashes the UTF-8 bytes with MD5 and writes
        ''' the 16-byte digest as four base-36 groups.
        ''' </summary>
        Public Shared Function ComputeFingerprint() As String

            _hardwareValues = New Dictionary(Of String, String)
            ' The file name always goes in first, so the hash covers it even when every hardware
            ' flag is off.
            _hardwareValues.Add(Localization.StringResources.GetString90(), FileName)

            Dim processor As String
            If ProcessorEnabled Then
                processor = QueryWmi(Localization.StringResources.GetString91(), Localization.StringResources.GetString92())
                _hardwareValues.Add(Localization.StringResources.GetString91(), processor)
            End If

            Dim board As String
            If BoardEnabled Then
                board = QueryWmi(Localization.StringResources.GetString93(), Localization.StringResources.GetString94())
                _hardwareValues.Add(Localization.StringResources.GetString93(), board)
            End If

            Dim bios As String
            If BiosEnabled Then
                bios = QueryWmi(Localization.StringResources.GetString93(), Localization.StringResources.GetString95())
                _hardwareValues.Add(Localization.StringResources.GetString96(), bios)

            End If

            Dim disk As String
            If DiskEnabled Then
                disk = QueryWmi(Localization.StringResources.GetString97(), Localization.StringResources.GetString98())
                _hardwareValues.Add(Localization.StringResources.GetString97(), disk)

            End If

            Dim network As String
            If NetworkEnabled Then
                network = QueryWmi(Localization.StringResources.GetString99(), Localization.StringResources.GetString100())
                _hardwareValues.Add(Localization.StringResources.GetString99(), network)
            End If

            Dim video As String
            If VideoEnabled Then
                video = QueryWmi(Localization.StringResources.GetString101(), Localization.StringResources.GetString94())
                _hardwareValues.Add(Localization.StringResources.GetString101(), video)
            End If

            Dim memory As String
            If MemoryEnabled Then
                memory = QueryWmi(Localization.StringResources.GetString102(), Localization.StringResources.GetString94())
                _hardwareValues.Add(Localization.StringResources.GetString102(), memory)
            End If

            Dim os As String
            If OsEnabled Then
                os = QueryWmi(Localization.StringResources.GetString103(), Localization.StringResources.GetString94())
                _hardwareValues.Add(Localization.StringResources.GetString103(), os)
            End If


            ' Each value is normalized before joining, so spacing or punctuation inside a WMI
            ' string never affects the hash.
            Dim joined As String = String.Join(Localization.StringResources.GetString10(), _hardwareValues.Values.Select(Function(value) Normalize(value)))

            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(joined)
            Dim hasher = System.Security.Cryptography.MD5.Create
            Dim hash = hasher.ComputeHash(bytes)
            ' Each 4-byte slice at offsets 0, 4, 8 and 12 is read as an unsigned 32-bit value; the
            ' largest, 4294967295, exceeds 36^6, so a group takes up to seven base-36 digits, and
            ' groups are not padded to equal length.
            Dim parts As String() = {ToBase(BitConverter.ToUInt32(hash, 0), 36), ToBase(BitConverter.ToUInt32(hash, 4), 36), ToBase(BitConverter.ToUInt32(hash, 8), 36), ToBase(BitConverter.ToUInt32(hash, 12), 36)}
            Return String.Join(Localization.StringResources.GetString104(), parts)
        End Function


        ''' <summary>
        ''' Walks from the end so that Remove never shifts characters still to be visited; any
        ''' character whose upper-case form is outside A–Z and 0–9 is dropped, e.g. "Intel(R) Core"
        ''' becomes "INTELRCORE".
        ''' </summary>
        Private Shared Function Normalize(value As String) As String
            For index = value.Length - 1 To 0 Step -1
                Dim ch As Char = Char.ToUpper(value(index))
                If ch < "A"c OrElse ch > "Z"c Then If ch < "0"c OrElse ch > "9"c Then value = value.Remove(index, 1)
            Next index
            Return value.ToUpper()
        End Function


        ''' <summary>
        ''' Returns the requested property of the first object the query yields; if reading it
        ''' throws, for instance on a null property, the message is shown and the next object is
        ''' tried, and when none succeed the GetString10 resource is returned.
        ''' </summary>
        Private Shared Function QueryWmi(className As String, propertyName As String) As String

            Dim searcher As New Management.ManagementObjectSearcher(Localization.StringResources.GetString105() & className)

            For Each item As Management.ManagementObject In searcher.Get()
                Try
                    Return item(propertyName).ToString

                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            Next item

            Return Localization.StringResources.GetString10()

        End Function


        ''' <summary>
        ''' Reverses the input, keeps only characters that parse as decimal digits and replaces each
        ''' with the table entry at that index; e.g. "a1b2" reverses to "2b1a" and yields entries 2
        ''' then 1, joined by the GetString106 resource.
        ''' </summary>
        Private Shared Function MapDigits(value As String) As String

            Dim words As New List(Of String)
            Dim chars As Char()
            Dim digit As Integer

            chars = value.ToCharArray
            Array.Reverse(chars)
            For Each ch In chars
                If Integer.TryParse(ch, digit) Then words.Add(_digitTable(digit))
            Next ch

            Return String.Join(Localization.StringResources.GetString106(), words)

        End Function


        ''' <summary>
        ''' Appends the digit expansion to the value, hashes the UTF-8 bytes with SHA-1 and returns
        ''' BitConverter's hyphenated hex: 20 bytes give 40 hex digits plus 19 hyphens, 59
        ''' characters, which is the prefix length ReadLicenseFile compares.
        ''' </summary>
        Public Shared Function ComputeSignature(value As String) As String

            Dim digits = MapDigits(value)

            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(value & digits)
            Dim hasher = System.Security.Cryptography.SHA1.Create
            Dim hash = hasher.ComputeHash(bytes)

            Return BitConverter.ToString(hash)

        End Function


        ''' <summary>
        ''' Turns each pair of hex characters into one byte and decodes the bytes as UTF-8; the
        ''' length is halved with integer division, so an odd trailing character is not read, and a
        ''' non-hex pair makes Convert.ToByte throw.
        ''' </summary>
        Private Shared Function HexToString(hex As String) As String

            Dim bytes(hex.Length \ 2 - 1) As Byte
            For index = 0 To bytes.Length - 1
                bytes(index) = Convert.ToByte(hex.Substring(index * 2, 2), 16)
            Next
            Return System.Text.Encoding.UTF8.GetString(bytes)

        End Function


        ''' <summary>
        ''' Returns five slots: slot 2 always holds the current fingerprint, while slots 0, 1, 3 and
        ''' 4 are filled only when the file exists, its signature starts with ComputeSignature of
        ''' the fingerprint and both hex sections decode, and otherwise stay Nothing.
        ''' </summary>
        Public Shared Function ReadLicenseFile() As String()

            Dim result As String() = {Nothing, Nothing, Nothing, Nothing, Nothing}

            ' The license is looked for in the application's startup folder, named FileName
            ' followed by FileExtension.
            Dim licensePath = System.IO.Path.Combine(Application.StartupPath, FileName & FileExtension)
            Dim fingerprint = ComputeFingerprint()
            result(2) = fingerprint
            ' A missing file is not an error; the caller still receives the fingerprint in slot 2.
            If Not IO.File.Exists(licensePath) Then Return result

            Dim signature As String = Nothing
            Dim payload As String = Nothing

            Try
                ' The file is read as length-prefixed strings in BinaryWriter.Write(String)
                ' format; the first string read is overwritten by the second, which becomes the
                ' signature, and the third is the payload.
                Using reader As New System.IO.BinaryReader(System.IO.File.Open(licensePath, IO.FileMode.Open))
                    signature = reader.ReadString()
                    signature = reader.ReadString()
                    payload = reader.ReadString()

                End Using

            Catch ex As Exception
                ' Read errors are rethrown unchanged, so a truncated or locked file reaches the
                ' caller instead of producing the fingerprint-only result.
                Throw

            End Try

            Dim expected = ComputeSignature(fingerprint)
            ' The first 59 characters match the length of ComputeSignature's output; Mid from
            ' position 60 then takes everything after that prefix as hex-encoded data.
            Dim prefix = Left(signature, 59)

            If prefix = expected Then

                Try

                    result(0) = Localization.StringResources.GetString104()
                    ' Both encoded sections get the same separator replacement before decoding;
                    ' slot 0 receives that separator resource and slot 3 the matched prefix.
                    result(1) = HexToString(Mid(signature, 60).Replace(Localization.StringResources.GetString104(), Localization.StringResources.GetString10()))
                    result(3) = prefix
                    result(4) = HexToString(payload.Replace(Localization.StringResources.GetString104(), Localization.StringResources.GetString10()))

                Catch ex As Exception

                    ' Any decoding failure clears every slot set above, leaving only the
                    ' fingerprint, so partial results are never returned.
                    result(0) = Nothing
                    result(1) = Nothing
                    result(3) = Nothing
                    result(4) = Nothing

                End Try

            End If

            Return result

        End Function


        ''' <summary>
        ''' Repeated division by the radix, inserting each remainder's character at the front; e.g.
        ''' 100 in base 36 gives remainder 28, then 2, so the result is the GetString109 characters
        ''' at positions 2 and 28. A value of 0 skips the loop and returns an empty string.
        ''' </summary>
        Private Shared Function ToBase(ByVal value As Long, radix As Short) As String

            Dim digit As Integer
            Dim builder As New Text.StringBuilder

            If value < 0 Then
                Throw New ArgumentException(Localization.StringResources.GetString107())
            End If

            ' Only radixes 2 through 36 are accepted.
            If radix < 2 Or radix > 36 Then
                Throw New ArgumentException(Localization.StringResources.GetString108())
            End If

            While value <> 0

                digit = CInt((value Mod radix))
                value = value \ radix
                builder.Insert(0, Localization.StringResources.GetString109()(digit))

            End While

            Return builder.ToString

        End Function

        ''' <summary>
        ''' Inverse of ToBase: looks up each upper-cased character among the first radix characters
        ''' of the digit resource and accumulates result * radix + digit, so digit values 2 and 28
        ''' in base 36 give 2*36+28 = 100; a character outside that prefix throws.
        ''' </summary>
        Private Shared Function FromBase(ByVal value As String, ByVal radix As Integer) As Long

            ' Not and And act on Booleans here, so the test means radix is between 2 and 36
            ' inclusive.
            If Not radix < 2 And Not radix > 36 Then

                Dim result As Long
                Dim ch As Char
                Dim digits As String
                Dim digitValue As Long

                digits = Localization.StringResources.GetString109().Substring(0, radix)

                For Each ch In value.ToUpper

                    digitValue = CLng(digits.IndexOf(ch))
                    If digitValue < 0 Then Throw New ArgumentException(Localization.StringResources.GetString110())
                    result = result * radix + digitValue

                Next ch

                Return result

            Else

                Throw New ArgumentException(Localization.StringResources.GetString108())

            End If

        End Function

    End Class

    ''' <summary>
    ''' Collects visible, titled top-level windows owned by one process, keyed by handle; the target
    ''' process id and the result map are instance fields shared between FindWindowTitles and the
    ''' EnumWindows callback, so one instance must not run two searches at once.
    ''' </summary>
    Public Class WindowTitleFinder

        <DllImport("USER32.DLL", EntryPoint:="GetShellWindow")>
        Private Shared Function GetShellWindow() As IntPtr
        End Function

        <DllImport("USER32.DLL", EntryPoint:="GetWindowText")>
        Private Shared Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
        End Function

        <DllImport("USER32.DLL", EntryPoint:="GetWindowTextLength")>
        Private Shared Function GetWindowTextLength(ByVal hWnd As IntPtr) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="GetWindowThreadProcessId", SetLastError:=True)>
        Private Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, <Out()> ByRef processId As UInteger) As UInteger
        End Function

        <DllImport("USER32.DLL", EntryPoint:="IsWindowVisible")>
        Private Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
        End Function

        <DllImport("USER32.DLL", EntryPoint:="EnumWindows")>
        Private Shared Function EnumWindows(ByVal lpEnumFunc As TitleEnumProc, ByVal lParam As Integer) As Boolean
        End Function

        Private Delegate Function TitleEnumProc(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean

        Private _shellWindow As IntPtr
        Private _titles As Dictionary(Of IntPtr, String)
        Private _processId As Integer

        Public Sub New()

            ' The shell window is captured once and excluded from every search.
            _shellWindow = GetShellWindow()
            _titles = New Dictionary(Of IntPtr, String)

        End Sub


        Public Function FindWindowTitles(processId As Integer) As IDictionary(Of IntPtr, String)

            ' The same dictionary is cleared and returned on each call, so a result held from a
            ' previous call is replaced.
            _titles.Clear()

            _processId = processId

            ' EnumWindows calls OnWindow synchronously for each top-level window before returning,
            ' so _titles is complete when it is returned.
            EnumWindows(New TitleEnumProc(AddressOf OnWindow), 0)

            Return _titles

        End Function


        ''' <summary>
        ''' Always returns True so enumeration covers every window; windows with empty titles or
        ''' another owning process are skipped before any text is read.
        ''' </summary>
        Private Function OnWindow(hWnd As IntPtr, lParam As Integer) As Boolean

            If hWnd <> _shellWindow AndAlso IsWindowVisible(hWnd) Then
                Dim length = GetWindowTextLength(hWnd)
                If length = 0 Then Return True
                Dim windowProcessId As UInteger
                GetWindowThreadProcessId(hWnd, windowProcessId)
                If windowProcessId <> _processId Then Return True
                Dim builder As Text.StringBuilder = New Text.StringBuilder(length)
                ' The buffer size passed includes room for the terminating null, hence length + 1.
                GetWindowText(hWnd, builder, length + 1)
                _titles.Add(hWnd, builder.ToString)
            End If

            Return True

        End Function

    End Class

    ''' <summary>
    ''' Drives a running automation server through late binding: Start attaches to the active
    ''' workbook and creates the ListItemAutomator, FillListBox and ProcessSelection use that
    ''' automator, and ReleaseComObjects frees the held references. Automator progress is forwarded
    ''' to the BackgroundWorker passed to the second constructor.
    ''' </summary>
    Public Class ComAutomationRunner

        Private _application As Object
        Private _workbook As Object
        Private _workbookName As Object

        Private _automator As ListItemAutomator

        Private _sourceNames As List(Of String)
        Private _targetNames As List(Of String)

        Private _worker As BackgroundWorker

        Public Delegate Sub ProgressCallback(ByVal sender As Object, ByVal e As ProgressEventArgs)

        Public Event ProgressHandler As ProgressCallback

        Public Sub New()
        End Sub

        Public Sub New(worker As BackgroundWorker)
            _worker = worker
        End Sub


        ''' <summary>
        ''' Exits early, leaving _automator unset, when no server is running, no workbook is active
        ''' or the workbook's type name differs from the expected resource.
        ''' </summary>
        Public Sub Start()

            Dim sheet As Object
            _application = ComObjects.GetAutomationObject()
            If _application Is Nothing Then Exit Sub
            _workbook = ComObjects.GetActiveWorkbook
            If _workbook Is Nothing Then Exit Sub
            sheet = _workbook.ActiveSheet
            ' TypeName on a late-bound object returns its COM type name, which gates all further
            ' work.
            If TypeName(_workbook) = Localization.StringResources.GetString112() Then
                _workbookName = _workbook.Name
                sheet = _workbook.ActiveSheet
                sheet.Activate()
                ' The sheet method named by a resource is invoked late-bound with the workbook
                ' name as its argument.
                CallByName(sheet, Localization.StringResources.GetString115(), CallType.Method, _workbookName)
                _application.InputBox(Localization.StringResources.GetString4())
            Else
                MsgBox(Localization.StringResources.GetString117(), MsgBoxStyle.Exclamation, Localization.StringResources.GetString118())
                ComObjects.ReleaseComObject(sheet)
                Exit Sub
            End If

            _automator = New ListItemAutomator

            AddHandler _automator.ProgressChanged, AddressOf OnAutomatorProgress

            ' The sheet is only needed inside Start and is released at once; the workbook and
            ' application stay held until ReleaseComObjects.
            ComObjects.ReleaseComObject(sheet)

        End Sub


        Private Sub OnAutomatorProgress(sender As Object, e As ProgressEventArgs)

            ' If the percentage is fractional, CInt rounds it to the nearest integer with halves
            ' to even (42.5 becomes 42); the current index travels as the progress UserState.
            _worker.ReportProgress(CInt(e.GetPercentComplete()), e.GetCurrentIndex())

        End Sub

        ''' <summary>
        ''' Releases from the narrowest reference up to the application; each call also sets its
        ''' field to Nothing through the ByRef parameter.
        ''' </summary>
        Public Sub ReleaseComObjects()

            ComObjects.ReleaseComObject(_workbookName)
            ComObjects.ReleaseComObject(_workbook)
            ComObjects.ReleaseComObject(_application)

        End Sub

        ''' <summary>
        ''' Replaces the list box contents with every item name the automator reads, then invokes
        ''' its toolbar; nothing changes when the workbook type check fails, including when no
        ''' workbook is held.
        ''' </summary>
        Public Sub FillListBox(listBox As ListBox)

            If TypeName(_workbook) <> Localization.StringResources.GetString112() Then

                Exit Sub
            Else
                Dim names = _automator.ReadAllItemNames()
                listBox.Items.Clear()
                For Each name In names
                    listBox.Items.Add(name)
                Next name
                _automator.InvokeToolbar()
            End If

        End Sub

        ''' <summary>
        ''' Reads the automator's current names once and reports whether every element of col
        ''' appears among them; an empty col gives True.
        ''' </summary>
        Private Function ContainsAll(col As Object) As Boolean
            Dim val As Boolean = True
            Dim elems As List(Of String)

            elems = _automator.ReadAllItemNames()

            For Each el As String In col
                If Not elems.Contains(el) Then
                    val = False
                End If
            Next

            Return val
        End Function

        ''' <summary>
        ''' Does nothing for fewer than two names. If any name is missing from the automator's list,
        ''' only the toolbar is invoked and a warning shown; otherwise the selection sweep runs four
        ''' times in all before the check and toolbar steps.
        ''' </summary>
        Public Sub ProcessSelection(names As List(Of String))

            If names.Count >= 2 Then

                ' Expected names are set before the membership check, so they are recorded even
                ' when the check fails.
                _automator.SetExpectedNames(names)

                If ContainsAll(names) = False Then

                    _automator.InvokeToolbar()
                    MsgBox(Localization.StringResources.GetString119(), MsgBoxStyle.Exclamation, Localization.StringResources.GetString118())

                Else

                    _automator.RunSelectionSweep()
                    For pass = 1 To 3

                        _automator.RunSelectionSweep()

                    Next pass
                    _automator.InvokeCheck()
                    _automator.InvokeToolbar()

                End If

            End If

        End Sub

    End Class

    ''' <summary>
    ''' The module fields keep the last automation object and workbook fetched; GetActiveWorkbook
    ''' reads from _automationObject, so GetAutomationObject must succeed first, otherwise the
    ''' late-bound call fails, the message is shown and Nothing is returned.
    ''' </summary>
    Public Module ComObjects
        Public _automationObject As Object
        Public _activeWorkbook As Object

        Public Function GetAutomationObject() As Object

            Try
                ' GetObject with no path attaches to an already running instance of the class
                ' named by the resource and does not start one, so failure means no instance is
                ' running.
                _automationObject = GetObject(, Localization.StringResources.GetString120())
                Return _automationObject

            Catch ex As Exception
                MsgBox(Localization.StringResources.GetString121())
                Return Nothing
            End Try

        End Function

        Public Function GetActiveWorkbook() As Object

            Try
                _activeWorkbook = _automationObject.ActiveWorkbook
                Return _activeWorkbook

            Catch ex As Exception
                MsgBox(Localization.StringResources.GetString123())
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Errors from the release, such as passing Nothing or a non-COM object, are swallowed, and
        ''' Finally still clears the caller's variable.
        ''' </summary>
        Public Sub ReleaseComObject(ByRef comObject As Object)

            Try

                'force release regardless of the reference count 
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(comObject)

            Catch

            Finally

                comObject = Nothing

            End Try

        End Sub

        ''' <summary>
        ''' Replaces both resource strings with the current culture's decimal separator before
        ''' parsing, so either form parses under any culture; unparseable text returns 0 because
        ''' TryParse sets the value to 0 on failure.
        ''' </summary>
        Public Function ParseDecimal(ByVal text As String) As Double

        	Dim value As Double
            Dim separator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            Double.TryParse((Replace(Replace(text, Localization.StringResources.GetString106(), separator), Localization.StringResources.GetString89(), separator)), value)

            Return value

        End Function
    End Module

    ''' <summary>
    ''' Record filled by ChildWindowScanner.ReadWindowInfo: window text, class name and the handle
    ''' as a 32-bit integer.
    ''' </summary>
    Public Class WindowInfo

        Public Text As String = Localization.StringResources.GetString10()
        Public ClassName As String = Localization.StringResources.GetString10()
        Public Handle As Integer

    End Class

    ''' <summary>
    ''' Lists top-level or child windows, optionally filtered by class name ignoring case via
    ''' ToLower; the ByClass methods set a filter field and reset it in Finally, so an exception
    ''' during enumeration does not leave later calls filtered.
    ''' </summary>
    Public Class ChildWindowScanner

        Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As WindowEnumProc, ByVal lParam As Integer) As Integer
        Private Declare Function EnumChildWindows Lib "user32" (ByVal hWndParent As Integer, ByVal lpEnumFunc As WindowEnumProc, ByVal lParam As Integer) As Integer
        Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hWnd As Integer, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
        Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As Integer) As Integer
        Private Declare Function GetParent Lib "user32" (ByVal hWnd As Integer) As Integer
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As System.Text.StringBuilder) As Integer

        Private Delegate Function WindowEnumProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Integer

        Private _childWindows As New List(Of WindowInfo)
        Private _topWindows As New List(Of WindowInfo)
        ''' <summary>
        ''' A zero-length filter disables filtering; these fields start from, and are reset to, the
        ''' GetString10 resource.
        ''' </summary>
        Private _topClassFilter As String = Localization.StringResources.GetString10()
        Private _childClassFilter As String = Localization.StringResources.GetString10()

        Public Function GetTopLevelWindows() As List(Of WindowInfo)

            ' A fresh list on each call, so lists already returned to callers are not altered.
            _topWindows = New List(Of WindowInfo)

            EnumWindows(AddressOf OnTopWindow, 0)

            Return _topWindows

        End Function

        Public Function GetTopLevelWindowsByClass(ByVal className As String) As List(Of WindowInfo)

            _topClassFilter = className
            Try
                Return GetTopLevelWindows()
            Finally
                _topClassFilter = Localization.StringResources.GetString10()
            End Try

        End Function


        Public Function GetChildWindows(parent As Integer) As List(Of WindowInfo)

            _childWindows = New List(Of WindowInfo)

            EnumChildWindows(parent, AddressOf OnChildWindow, 0)

            Return _childWindows

        End Function


        Public Function GetChildWindowsByClass(parent As Integer, className As String) As List(Of WindowInfo)

            _childClassFilter = className
            Try
                Return GetChildWindows(parent)
            Finally
                _childClassFilter = Localization.StringResources.GetString10()
            End Try

        End Function


        Private Function OnTopWindow(hWnd As Integer, lParam As Integer) As Integer

            ' Only windows for which GetParent returns 0 and that are visible are collected.
            If GetParent(hWnd) = 0 Then

                If IsWindowVisible(hWnd) <> 0 Then

                    Dim info = ReadWindowInfo(hWnd)

                    If _topClassFilter.Length = 0 OrElse info.ClassName.ToLower = _topClassFilter.ToLower Then

                        _topWindows.Add(info)

                    End If

                End If

            End If

            ' Nonzero tells EnumWindows to continue, so every window is visited.
            Return 1

        End Function

        ''' <summary>
        ''' Unlike OnTopWindow, no visibility check is made, and EnumChildWindows also visits
        ''' descendants of children, so nested windows are included.
        ''' </summary>
        Private Function OnChildWindow(hWnd As Integer, lParam As Integer) As Integer

            Dim info = ReadWindowInfo(hWnd)

            If _childClassFilter.Length = 0 OrElse info.ClassName.ToLower = _childClassFilter.ToLower Then

                _childWindows.Add(info)

            End If

            Return 1

        End Function


        Private Function ReadWindowInfo(hWnd As Integer) As WindowInfo

            Dim info As New WindowInfo

            Dim length As Integer
            Dim textBuilder As New System.Text.StringBuilder

            ' Message 14 is WM_GETTEXTLENGTH and 13 is WM_GETTEXT, sent directly to the window.
            length = SendMessage(hWnd, 14, 0, 0)

            If length > 0 Then

                ' Capacity length + 1 leaves room for the terminating null that WM_GETTEXT writes;
                ' when the length is 0 the empty builder gives an empty Text.
                textBuilder = New System.Text.StringBuilder(length + 1)
                SendMessage(hWnd, 13, textBuilder.Capacity, textBuilder)

            End If

            Dim classBuilder As New System.Text.StringBuilder(64)

            ' Class names longer than 63 characters are cut to fit the 64-character buffer.
            GetClassName(hWnd, classBuilder, 64)

            info.ClassName = classBuilder.ToString
            info.Text = textBuilder.ToString
            info.Handle = hWnd

            Return info

        End Function

    End Class
End Namespace
