' Supplies each fixed string as its own shared function that returns a literal, with no state,
' lookup or culture handling, so every call yields the same text. Callers pick a string by the
' number in the function's name. The numbering has gaps, and several numbers share one text (13,
' 44 and 53; 15 and 21), so an edit reaches only the callers of that one number. The tests compare
' some results directly and look controls up by the same literal names, so changing a text can
' break them.
Namespace Localization

    ''' <summary>
    ''' The app's captions, control names, formats, patterns and names, one function for each
    ''' string that the forms and classes ask for.
    ''' </summary>
    Public Class StringResources

        Public Shared Function GetString4() As String
            Return "Applying the sheet order"
        End Function

        Public Shared Function GetString10() As String
            Return ""
        End Function

        Public Shared Function GetString13() As String
            Return "DejaVu Sans"
        End Function

        Public Shared Function GetString14() As String
            Return "Display"
        End Function

        Public Shared Function GetString15() As String
            Return "Machine key"
        End Function

        ''' <summary>
        ''' Control names like this one are also what the tests pass to Controls.Find, so a rename
        ''' here needs the same change in the tests.
        ''' </summary>
        Public Shared Function GetString16() As String
            Return "btnClose"
        End Function

        Public Shared Function GetString17() As String
            Return "Close"
        End Function

        Public Shared Function GetString18() As String
            Return "btnCopy"
        End Function

        Public Shared Function GetString19() As String
            Return "Copy to clipboard"
        End Function

        Public Shared Function GetString20() As String
            Return "CopyTextForm"
        End Function

        ''' <summary>
        ''' Same text as GetString15 but a separate function, so changing one leaves the other as it
        ''' is.
        ''' </summary>
        Public Shared Function GetString21() As String
            Return "Machine key"
        End Function

        Public Shared Function GetString22() As String
            Return "btnStressTest"
        End Function

        Public Shared Function GetString23() As String
            Return "Stress test"
        End Function

        ''' <summary>
        ''' The tests find the tab control under this name and expect its pages to read Sort and
        ''' Overview, in that order.
        ''' </summary>
        Public Shared Function GetString24() As String
            Return "tcMainArea"
        End Function

        Public Shared Function GetString25() As String
            Return "tpSort"
        End Function

        Public Shared Function GetString26() As String
            Return "Sort"
        End Function

        Public Shared Function GetString27() As String
            Return "lblDstCount"
        End Function

        ''' <summary>
        ''' Literal count text for an empty list; the tests expect exactly this on lblDstCount once
        ''' Reload empties the destination.
        ''' </summary>
        Public Shared Function GetString28() As String
            Return "0 items"
        End Function

        Public Shared Function GetString29() As String
            Return "lblSrcCount"
        End Function

        Public Shared Function GetString30() As String
            Return "btnReload"
        End Function

        Public Shared Function GetString31() As String
            Return "Reload"
        End Function

        Public Shared Function GetString32() As String
            Return "gbOrder"
        End Function

        Public Shared Function GetString33() As String
            Return "Order"
        End Function

        Public Shared Function GetString34() As String
            Return "btnSortDesc"
        End Function

        Public Shared Function GetString35() As String
            Return "Sort Z-A"
        End Function

        Public Shared Function GetString36() As String
            Return "btnSortAsc"
        End Function

        Public Shared Function GetString37() As String
            Return "Sort A-Z"
        End Function

        ''' <summary>
        ''' The tests set this checkbox to switch moving from single names to whole key groups.
        ''' </summary>
        Public Shared Function GetString38() As String
            Return "cbGroupByKey"
        End Function

        Public Shared Function GetString39() As String
            Return "Group"
        End Function

        Public Shared Function GetString40() As String
            Return "lblSorted"
        End Function

        Public Shared Function GetString41() As String
            Return "New order"
        End Function

        Public Shared Function GetString42() As String
            Return "lblAll"
        End Function

        Public Shared Function GetString43() As String
            Return "Sheets"
        End Function

        Public Shared Function GetString44() As String
            Return "DejaVu Sans"
        End Function

        Public Shared Function GetString45() As String
            Return "btnMoveDown"
        End Function

        Public Shared Function GetString46() As String
            Return "↓"
        End Function

        Public Shared Function GetString47() As String
            Return "btnMoveUp"
        End Function

        Public Shared Function GetString48() As String
            Return "↑"
        End Function

        Public Shared Function GetString49() As String
            Return "btnStart"
        End Function

        Public Shared Function GetString50() As String
            Return "Start"
        End Function

        Public Shared Function GetString51() As String
            Return "btnMoveLeft"
        End Function

        ''' <summary>
        ''' Move captions: the tests click btnMoveRight to send the selection to the destination
        ''' list and btnMoveLeft to bring it back.
        ''' </summary>
        Public Shared Function GetString52() As String
            Return "<"
        End Function

        Public Shared Function GetString53() As String
            Return "DejaVu Sans"
        End Function

        Public Shared Function GetString54() As String
            Return "btnMoveRight"
        End Function

        Public Shared Function GetString55() As String
            Return ">"
        End Function

        Public Shared Function GetString56() As String
            Return "lbDst"
        End Function

        Public Shared Function GetString57() As String
            Return "lbSrc"
        End Function

        Public Shared Function GetString58() As String
            Return "tpOverview"
        End Function

        Public Shared Function GetString59() As String
            Return "Overview"
        End Function

        Public Shared Function GetString60() As String
            Return "btnMachineKey"
        End Function

        Public Shared Function GetString61() As String
            Return "Machine key..."
        End Function

        Public Shared Function GetString62() As String
            Return "WebBrowser1"
        End Function

        Public Shared Function GetString63() As String
            Return "ssStatusBar"
        End Function

        Public Shared Function GetString64() As String
            Return "statLabel"
        End Function

        ''' <summary>
        ''' The tests expect this status text when no valid licence file is present, and the 20
        ''' matches the limit the unlicensed run test checks.
        ''' </summary>
        Public Shared Function GetString65() As String
            Return "Unlicensed: 20 sheets a run"
        End Function

        Public Shared Function GetString66() As String
            Return "MainForm"
        End Function

        Public Shared Function GetString67() As String
            Return "Activation"
        End Function

        ''' <summary>
        ''' Two values joined by one space: String.Format("{0} {1}", "App", "1.0") yields "App 1.0",
        ''' the window title the tests expect.
        ''' </summary>
        Public Shared Function GetString68() As String
            Return "{0} {1}"
        End Function

        ''' <summary>
        ''' Differs from GetString70 only by the trailing space: appending 3 gives "Sheet3" here and
        ''' "Sheet 3" there.
        ''' </summary>
        Public Shared Function GetString69() As String
            Return "Sheet"
        End Function

        Public Shared Function GetString70() As String
            Return "Sheet "
        End Function

        Public Shared Function GetString71() As String
            Return "Data"
        End Function

        Public Shared Function GetString72() As String
            Return "Report 2024-"
        End Function

        Public Shared Function GetString73() As String
            Return ""
        End Function

        ''' <summary>
        ''' Count format: String.Format with 25 gives "25 items", which the tests read from
        ''' lblSrcCount for the 25-sheet test workbook.
        ''' </summary>
        Public Shared Function GetString74() As String
            Return "{0} items"
        End Function

        Public Shared Function GetString75() As String
            Return "*"
        End Function

        ''' <summary>
        ''' Captures the whole name as group 1, so under this pattern every name forms its own key:
        ''' "Sheet10" yields "Sheet10".
        ''' </summary>
        Public Shared Function GetString76() As String
            Return "^(.*)$"
        End Function

        Public Shared Function GetString77() As String
            Return "*#"
        End Function

        ''' <summary>
        ''' The lazy group 1 keeps everything before the trailing digits: "Sheet10" gives "Sheet",
        ''' "Data 1" gives "Data " with its space, and a name with no trailing digit, such as
        ''' "Summary", does not match at all.
        ''' </summary>
        Public Shared Function GetString78() As String
            Return "^(.*?)\d+$"
        End Function

        ''' <summary>
        ''' Captures only the trailing run of digits: "Sheet10" gives "10" and "Summary" has no
        ''' match; the tests expect Sheet2 before Sheet10, the numeric order of these captures.
        ''' </summary>
        Public Shared Function GetString79() As String
            Return "(\d+)$"
        End Function

        ''' <summary>
        ''' Per-sheet status format; String.Format with 3 gives "Applying sheet 3".
        ''' </summary>
        Public Shared Function GetString80() As String
            Return "Applying sheet {0}"
        End Function

        ''' <summary>
        ''' Final status text; the tests read it from the progress form's status label after a
        ''' successful run.
        ''' </summary>
        Public Shared Function GetString81() As String
            Return "Done"
        End Function

        Public Shared Function GetString82() As String
            Return "about:blank"
        End Function

        Public Shared Function GetString83() As String
            Return "_progressBar"
        End Function

        Public Shared Function GetString84() As String
            Return "Starting..."
        End Function

        Public Shared Function GetString85() As String
            Return "ProgressForm"
        End Function

        Public Shared Function GetString86() As String
            Return "Applying the order"
        End Function

        ''' <summary>
        ''' Extension with its leading dot, ready to append to a bare file name.
        ''' </summary>
        Public Shared Function GetString87() As String
            Return ".lic"
        End Function

        Public Shared Function GetString88() As String
            Return " "
        End Function

        Public Shared Function GetString89() As String
            Return ","
        End Function

        Public Shared Function GetString90() As String
            Return "Product"
        End Function

        Public Shared Function GetString91() As String
            Return "Win32_Processor"
        End Function

        Public Shared Function GetString92() As String
            Return "ProcessorId"
        End Function

        Public Shared Function GetString93() As String
            Return "Win32_BaseBoard"
        End Function

        Public Shared Function GetString94() As String
            Return "SerialNumber"
        End Function

        Public Shared Function GetString95() As String
            Return "Version"
        End Function

        Public Shared Function GetString96() As String
            Return "Win32_BIOS"
        End Function

        Public Shared Function GetString97() As String
            Return "Win32_DiskDrive"
        End Function

        Public Shared Function GetString98() As String
            Return "Model"
        End Function

        Public Shared Function GetString99() As String
            Return "Win32_NetworkAdapterConfiguration"
        End Function

        Public Shared Function GetString100() As String
            Return "MACAddress"
        End Function

        Public Shared Function GetString101() As String
            Return "Win32_VideoController"
        End Function

        Public Shared Function GetString102() As String
            Return "Win32_PhysicalMemory"
        End Function

        Public Shared Function GetString103() As String
            Return "Win32_OperatingSystem"
        End Function

        Public Shared Function GetString104() As String
            Return "-"
        End Function

        Public Shared Function GetString105() As String
            Return "SELECT * FROM "
        End Function

        Public Shared Function GetString106() As String
            Return "."
        End Function

        Public Shared Function GetString107() As String
            Return "The value must not be negative."
        End Function

        ''' <summary>
        ''' The radix bound of 36 equals the length of the digit alphabet below, one symbol per
        ''' digit value.
        ''' </summary>
        Public Shared Function GetString108() As String
            Return "The radix must lie between 2 and 36."
        End Function

        ''' <summary>
        ''' Digit alphabet indexed by value: index 10 is "A" and index 35 is "Z", so in radix 16 the
        ''' value 255 is written "FF".
        ''' </summary>
        Public Shared Function GetString109() As String
            Return "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        End Function

        Public Shared Function GetString110() As String
            Return "The value holds a character that is not a digit of the radix."
        End Function

        Public Shared Function GetString112() As String
            Return "Workbook"
        End Function

        Public Shared Function GetString115() As String
            Return "Evaluate"
        End Function

        Public Shared Function GetString117() As String
            Return "The active document is not a workbook."
        End Function

        ''' <summary>
        ''' The tests wait for a message box with this caption after a failed run and then close it.
        ''' </summary>
        Public Shared Function GetString118() As String
            Return "Sheet order"
        End Function

        Public Shared Function GetString119() As String
            Return "Some names are not in the workbook. Reload the list and try again."
        End Function

        Public Shared Function GetString120() As String
            Return "Excel.Application"
        End Function

        Public Shared Function GetString121() As String
            Return "The spreadsheet application is not running."
        End Function

        Public Shared Function GetString123() As String
            Return "No workbook is open in the spreadsheet application."
        End Function

    End Class

End Namespace
