' Stands in for the COM objects behind Visual Studio's automation interfaces. Each host object is a
' plain class holding only the members that the add-in and OutlinesSupport call; a RealProxy hands
' it out as a transparent proxy that casts to the interop interfaces it plays and passes every call
' on to the class by member name.
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>
''' A host object that callers see as the interfaces it plays.
''' </summary>
Public MustInherit Class Played
    Private ReadOnly _plays As Type()
    Private _proxy As Object

    Protected Sub New(ParamArray plays As Type())
        _plays = plays
    End Sub

    ''' <summary>
    ''' One proxy for each object, so that two calls that return the same object return the same
    ''' reference.
    ''' </summary>
    Public Function Proxy() As Object
        If _proxy Is Nothing Then _proxy = New Forwarder(Me, _plays).GetTransparentProxy()
        Return _proxy
    End Function

    ''' <summary>
    ''' Whether the object plays the COM interface of this IID.
    ''' </summary>
    Public Function Plays(iid As Guid) As Boolean
        Return _plays.Any(Function(t) t.GUID = iid OrElse t.GetInterfaces().Any(Function(i) i.GUID = iid))
    End Function

    ''' <summary>
    ''' Host objects, and arrays of them, become what the caller sees.
    ''' </summary>
    Public Shared Function Wrap(value As Object) As Object
        If TypeOf value Is Played Then Return DirectCast(value, Played).Proxy()
        If TypeOf value Is Object() AndAlso DirectCast(value, Object()).Any(Function(v) TypeOf v Is Played) Then
            Return DirectCast(value, Object()).Select(Function(v) Wrap(v)).ToArray()
        End If
        Return value
    End Function

    ''' <summary>
    ''' A proxy that a caller hands back becomes the host object behind it.
    ''' </summary>
    Public Shared Function Unwrap(value As Object) As Object
        If value IsNot Nothing AndAlso RemotingServices.IsTransparentProxy(value) Then
            Dim forwarder = TryCast(RemotingServices.GetRealProxy(value), Forwarder)
            If forwarder IsNot Nothing Then Return forwarder.Target
        End If
        Return value
    End Function

    ''' <summary>
    ''' Enumerators over host objects give what the caller sees.
    ''' </summary>
    Protected Shared Function Enumerate(items As IEnumerable) As IEnumerator
        Return items.Cast(Of Object)().Select(Function(v) Wrap(v)).ToArray().GetEnumerator()
    End Function

    ''' <summary>
    ''' An optional argument that the caller left out.
    ''' </summary>
    Protected Shared Function Omitted(value As Object) As Boolean
        Return value Is Nothing OrElse TypeOf value Is Missing
    End Function
End Class

Friend Class Forwarder
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Public ReadOnly Target As Played
    Private ReadOnly _plays As Type()

    Public Sub New(target As Played, plays As Type())
        MyBase.New(plays(0))
        Me.Target = target
        _plays = plays
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName
        Get
            Return _plays(0).FullName
        End Get
        Set(value As String)
        End Set
    End Property

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return _plays.Any(Function(t) fromType.IsAssignableFrom(t))
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim callMessage = DirectCast(msg, IMethodCallMessage)
        Dim args = callMessage.Args
        Try
            Dim method = FindMethod(callMessage.MethodName, args)
            If method Is Nothing Then
                Throw New NotImplementedException("The Visual Studio stand-in has no " & callMessage.MethodBase.DeclaringType.Name & "." & callMessage.MethodName)
            End If
            Dim result = method.Invoke(Target, args)
            For i = 0 To args.Length - 1
                args(i) = Played.Wrap(args(i))
            Next
            Return New ReturnMessage(Played.Wrap(result), args, args.Length, callMessage.LogicalCallContext, callMessage)
        Catch ex As TargetInvocationException
            Return New ReturnMessage(ex.InnerException, callMessage)
        Catch ex As Exception
            Return New ReturnMessage(ex, callMessage)
        End Try
    End Function

    ''' <summary>
    ''' The member of the same name and number of parameters; proxies among the arguments become
    ''' the host objects behind them, and arguments left out become Nothing. Arrays stay the caller's, so that what is written in them
    ''' reaches the caller. An interface's parameterized property (get_Item, get_IsOpen) may be a
    ''' method here.
    ''' </summary>
    Private Function FindMethod(name As String, args As Object()) As MethodInfo
        For i = 0 To args.Length - 1
            args(i) = If(TypeOf args(i) Is Missing, Nothing, Played.Unwrap(args(i)))
        Next
        Dim fits = Function(m As MethodInfo) m.GetParameters().Length = args.Length AndAlso
            m.GetParameters().Select(Function(p, i) args(i) Is Nothing OrElse p.ParameterType.IsByRef OrElse p.ParameterType.IsInstanceOfType(args(i))).All(Function(fit) fit)
        Dim methods = Target.GetType().GetMethods()
        Return If(methods.FirstOrDefault(Function(m) m.Name = name AndAlso fits(m)),
                  methods.FirstOrDefault(Function(m) name.StartsWith("get_") AndAlso m.Name = name.Substring(4) AndAlso fits(m)))
    End Function
End Class
