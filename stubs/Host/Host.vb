' Stand-in for the AutoCAD host program. It does AutoCAD's part for an add-in: loads the DLL,
' calls Initialize on its IExtensionApplication types, runs each named command, and keeps the
' window loop going while a form is open. AutoCAD's SETVAR <name> <value> among the commands sets
' a system variable, the value as text. Plotters/ and Plot Styles/ beside it hold the sample
' devices and style sheets.
Imports Autodesk.AutoCAD.Runtime

Public Module Host
    Public Sub Main(ByVal args As String())
        If args.Length = 0 Then
            Console.WriteLine("Usage: acad.exe <add-in dll> [COMMAND | SETVAR <name> <value> ...]")
            Return
        End If
        Dim addIn = Assembly.LoadFrom(args(0))
        Dim applications = addIn.GetTypes().
            Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract).
            Select(Function(t) CType(Activator.CreateInstance(t), IExtensionApplication)).ToList()
        For Each application In applications
            application.Initialize()
        Next
        Dim i = 1
        Do While i < args.Length
            If String.Equals(args(i), "SETVAR", StringComparison.OrdinalIgnoreCase) AndAlso i + 2 < args.Length Then
                Console.WriteLine(vbLf & "Command: SETVAR " & args(i + 1) & " " & args(i + 2))
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable(args(i + 1), args(i + 2))
                i += 3
            Else
                RunCommand(addIn, args(i))
                i += 1
            End If
        Loop
        Do While System.Windows.Forms.Application.OpenForms.Count > 0
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        For Each application In applications
            application.Terminate()
        Next
    End Sub

    ''' <summary>
    ''' Runs the method whose CommandMethod attribute carries this global name, on a new instance
    ''' of its class unless it is Shared.
    ''' </summary>
    Private Sub RunCommand(ByVal addIn As Assembly, ByVal command As String)
        Console.WriteLine(vbLf & "Command: " & command)
        For Each type In addIn.GetTypes()
            For Each method In type.GetMethods()
                Dim attribute = method.GetCustomAttribute(Of CommandMethodAttribute)()
                If attribute IsNot Nothing AndAlso String.Equals(attribute.GlobalName, command, StringComparison.OrdinalIgnoreCase) Then
                    method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(type)), Nothing)
                    Return
                End If
            Next
        Next
        Console.WriteLine("Unknown command """ & command.ToUpperInvariant() & """.")
    End Sub
End Module
