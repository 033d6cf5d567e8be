' Stand-in written for this project: passes a plain class of the stand-in host off as one of the
' host's automation interfaces (EnvDTE). Each call on the interface is sent by member name to the
' same-named member of the plain class (a property X as get_X/set_X); ByRef arguments are copied
' back. A member the plain class lacks throws NotImplementedException, so only the members that
' the add-in calls need writing.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Namespace Host

    Public Class InterfaceProxy
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly _target As Object
        Private ReadOnly _interface As Type

        Private Sub New(ByVal interfaceType As Type, ByVal target As Object)
            MyBase.New(interfaceType)
            _interface = interfaceType
            _target = target
        End Sub

        ''' <summary>
        ''' Returns target seen as interfaceType: target itself when it already is one, else a
        ''' proxy that sends the interface's calls to it.
        ''' </summary>
        Public Shared Function Wrap(ByVal target As Object, ByVal interfaceType As Type) As Object
            If target Is Nothing OrElse interfaceType.IsInstanceOfType(target) Then Return target
            Return New InterfaceProxy(interfaceType, target).GetTransparentProxy()
        End Function

        Public Shared Function Wrap(Of T)(ByVal target As Object) As T
            Return CType(Wrap(target, GetType(T)), T)
        End Function

        ''' <summary>
        ''' Returns the plain object behind a proxy made here, or o itself.
        ''' </summary>
        Public Shared Function Unwrap(ByVal o As Object) As Object
            If o IsNot Nothing AndAlso RemotingServices.IsTransparentProxy(o) Then
                Dim p As InterfaceProxy = TryCast(RemotingServices.GetRealProxy(o), InterfaceProxy)
                If p IsNot Nothing Then Return p._target
            End If
            Return o
        End Function

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim mcall As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim called As MethodInfo = CType(mcall.MethodBase, MethodInfo)
            Dim args() As Object = mcall.Args
            Dim params() As ParameterInfo = called.GetParameters()
            Try
                Dim m As MethodInfo = FindMethod(mcall.MethodName, args.Length)
                If m Is Nothing Then
                    Throw New NotImplementedException(_interface.FullName & "." & mcall.MethodName & " is not written in the stand-in host (" & _target.GetType().Name & ").")
                End If
                Dim targetParams() As ParameterInfo = m.GetParameters()
                For i As Integer = 0 To args.Length - 1
                    args(i) = Adapt(Unwrap(args(i)), targetParams(i).ParameterType)
                Next
                Dim result As Object
                Try
                    result = m.Invoke(_target, args)
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
                ' ByRef values go back as the interface declares them.
                For i As Integer = 0 To args.Length - 1
                    If params(i).ParameterType.IsByRef Then
                        args(i) = Adapt(args(i), params(i).ParameterType)
                    Else
                        args(i) = mcall.Args(i)
                    End If
                Next
                Return New ReturnMessage(Adapt(result, called.ReturnType), args, args.Length, mcall.LogicalCallContext, mcall)
            Catch ex As Exception
                Return New ReturnMessage(ex, mcall)
            End Try
        End Function

        Private Function FindMethod(ByVal name As String, ByVal argCount As Integer) As MethodInfo
            For Each m As MethodInfo In _target.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                If String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters().Length = argCount Then Return m
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Makes value fit type: plain host objects become proxies of an interface, numbers
        ''' become enums and back.
        ''' </summary>
        Private Shared Function Adapt(ByVal value As Object, ByVal type As Type) As Object
            If type.IsByRef Then type = type.GetElementType()
            If value Is Nothing OrElse type Is GetType(Void) OrElse type.IsInstanceOfType(value) Then Return value
            If type.IsInterface Then Return Wrap(value, type)
            If type.IsEnum Then Return [Enum].ToObject(type, value)
            If TypeOf value Is IConvertible Then Return Convert.ChangeType(value, type)
            Return value
        End Function

        Public Property TypeName() As String Implements IRemotingTypeInfo.TypeName
            Get
                Return _interface.AssemblyQualifiedName
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>
        ''' The proxy casts to its interface and the interfaces that one derives from, and also
        ''' between a pair such as DTE and _DTE.
        ''' </summary>
        Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            If fromType.IsAssignableFrom(_interface) OrElse fromType.IsInstanceOfType(_target) Then Return True
            Return fromType.IsInterface AndAlso fromType.Namespace = _interface.Namespace AndAlso fromType.Name.TrimStart("_"c) = _interface.Name.TrimStart("_"c)
        End Function

    End Class

End Namespace
