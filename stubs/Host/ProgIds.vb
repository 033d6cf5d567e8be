' Stand-in written for this project: what COM class registration gives the real host, finding
' the class that a ProgId names. There is no COM here: a ProgId Library.Class names the class
' whose ProgIdAttribute is that ProgId, in the assembly named Library beside the host.
Imports System.Runtime.InteropServices

Namespace Host

    Public Module ProgIds

        ''' <summary>
        ''' Creates the class that progId names.
        ''' </summary>
        Public Function Create(ByVal progId As String) As Object
            Dim asm As [Assembly] = [Assembly].Load(progId.Split("."c)(0))
            Return Activator.CreateInstance(asm.GetTypes().First(Function(t) t.GetCustomAttributes(Of ProgIdAttribute)().Any(Function(a) a.Value = progId)))
        End Function

    End Module

End Namespace
