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

        Private ReadOnly _target As Object

        Private Sub New(ByVal interfaceType As Type, ByVal target As Object)
            MyBase.New(interfaceType)
            _target = target
        End Sub

        ''' <summary>
        ''' Returns target seen as the interface T.
        ''' </summary>
        Public Shared Function Wrap(Of T)(ByVal target As Object) As T
            Return CType(Adapt(target, GetType(T)), T)
        End Function

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim mcall As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim called As MethodInfo = CType(mcall.MethodBase, MethodInfo)
            Dim args() As Object = mcall.Args
            Dim m As MethodInfo = _target.GetType().GetMethods().FirstOrDefault(Function(x) x.Name = called.Name AndAlso x.GetParameters().Length = args.Length)
            If m Is Nothing Then Throw New NotImplementedException(called.DeclaringType.FullName & "." & called.Name & " is not written in the stand-in host.")
            ' A proxy made here goes to the host as the plain object behind it.
            For i As Integer = 0 To args.Length - 1
                If RemotingServices.IsTransparentProxy(args(i)) Then args(i) = CType(RemotingServices.GetRealProxy(args(i)), InterfaceProxy)._target
            Next
            Dim result As Object = m.Invoke(_target, args)
            ' What comes back, ByRef values too, is seen as the interface declares it.
            Dim params() As ParameterInfo = called.GetParameters()
            For i As Integer = 0 To args.Length - 1
                If params(i).ParameterType.IsByRef Then args(i) = Adapt(args(i), params(i).ParameterType.GetElementType())
            Next
            Return New ReturnMessage(Adapt(result, called.ReturnType), args, args.Length, mcall.LogicalCallContext, mcall)
        End Function

        ''' <summary>
        ''' A plain host object where type is an interface it does not implement goes as a proxy.
        ''' </summary>
        Private Shared Function Adapt(ByVal value As Object, ByVal type As Type) As Object
            If value Is Nothing OrElse type.IsInstanceOfType(value) Then Return value
            Return New InterfaceProxy(type, value).GetTransparentProxy()
        End Function

    End Class

End Namespace
