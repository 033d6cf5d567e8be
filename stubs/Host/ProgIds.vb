' Stand-in written for this project: what COM class registration gives the real host, finding
' the class that a ProgId names. There is no COM here: a ProgId names a class of the program, one
' whose ProgIdAttribute (or full name) equals it, in an assembly already loaded or beside the host.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Host

    Public Module ProgIds

        ''' <summary>
        ''' Returns the class that progId names, or Nothing.
        ''' </summary>
        Public Function FindType(ByVal progId As String) As Type
            Dim found As Type
            For Each asm As [Assembly] In AppDomain.CurrentDomain.GetAssemblies()
                found = FindIn(asm, progId)
                If found IsNot Nothing Then Return found
            Next
            ' Assemblies beside the host that nothing has loaded yet, such as the add-in's.
            Dim folder As String = Path.GetDirectoryName(GetType(ProgIds).Assembly.Location)
            For Each file As String In Directory.GetFiles(folder, "*.dll").Concat(Directory.GetFiles(folder, "*.exe"))
                Dim name As AssemblyName
                Try
                    name = AssemblyName.GetAssemblyName(file)
                Catch ex As Exception
                    Continue For
                End Try
                If AppDomain.CurrentDomain.GetAssemblies().Any(Function(a) a.FullName = name.FullName) Then Continue For
                Dim asm As [Assembly]
                Try
                    asm = [Assembly].Load(name)
                Catch ex As Exception
                    Continue For
                End Try
                found = FindIn(asm, progId)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Creates the class that progId names; throws when there is none, as COM does for an
        ''' unregistered class.
        ''' </summary>
        Public Function Create(ByVal progId As String) As Object
            Dim t As Type = FindType(progId)
            If t Is Nothing Then Throw New COMException("Class not registered: " & progId, &H80040154)
            Return Activator.CreateInstance(t)
        End Function

        Private Function FindIn(ByVal asm As [Assembly], ByVal progId As String) As Type
            If asm.IsDynamic OrElse asm.GlobalAssemblyCache Then Return Nothing
            Dim types() As Type
            Try
                types = asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            Catch ex As Exception
                Return Nothing
            End Try
            For Each t As Type In types
                If Not t.IsClass OrElse t.IsAbstract OrElse Not t.IsPublic Then Continue For
                Dim attr As ProgIdAttribute
                Try
                    attr = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute), False), ProgIdAttribute)
                Catch ex As Exception
                    Continue For
                End Try
                If attr IsNot Nothing AndAlso String.Equals(attr.Value, progId, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            For Each t As Type In types
                If t.IsClass AndAlso Not t.IsAbstract AndAlso t.IsPublic AndAlso String.Equals(t.FullName, progId, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            Return Nothing
        End Function

    End Module

End Namespace
