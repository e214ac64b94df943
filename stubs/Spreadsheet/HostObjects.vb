' Stand-in for Visual Basic's GetObject, which under Mono throws "Cannot create ActiveX component."
' for every class. In the global namespace it shadows the runtime's GetObject for the app.
Imports System.Runtime.InteropServices

Public Module HostObjects

    Private ReadOnly Running As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The running instance of the class whose ProgId is Class, made on the first call.
    ''' </summary>
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        SyncLock Running
            Dim instance As Object = Nothing
            If Running.TryGetValue([Class], instance) Then Return instance
            For Each type In GetType(HostObjects).Assembly.GetTypes()
                Dim progId = CType(Attribute.GetCustomAttribute(type, GetType(ProgIdAttribute)), ProgIdAttribute)
                If progId IsNot Nothing AndAlso String.Equals(progId.Value, [Class], StringComparison.OrdinalIgnoreCase) Then
                    instance = Activator.CreateInstance(type)
                    Running.Add([Class], instance)
                    Return instance
                End If
            Next
        End SyncLock
        Throw New Exception("Cannot create ActiveX component.")
    End Function

End Module
