' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' Every object the add-in gets from the stand-in IDE is a transparent proxy over a plain class
' derived from StandIn. The proxy forwards each call by name to that class (get_X / set_X to
' its property X, a method to the method of the same name, add_X / remove_X to the event list)
' and answers casts to the Visual Studio interfaces the class stands for.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>The base of the stand-in objects.</summary>
Public MustInherit Class StandIn
    Inherits MarshalByRefObject

    Private m_Proxy As Object
    Private ReadOnly m_Handlers As New Dictionary(Of String, [Delegate])(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The Visual Studio interfaces this object stands for.</summary>
    Protected MustOverride Function Interfaces() As Type()

    Friend Function StandsFor(t As Type) As Boolean
        If t.IsAssignableFrom(Me.GetType()) Then Return True
        For Each i As Type In Interfaces()
            If t.IsAssignableFrom(i) Then Return True
        Next
        Return False
    End Function

    ''' <summary>The object handed to the add-in (always the same one for this object).</summary>
    Public Function Proxy() As Object
        If m_Proxy Is Nothing Then m_Proxy = New StandInProxy(Me).GetTransparentProxy()
        Return m_Proxy
    End Function

    Friend Sub AddComHandler(name As String, handler As [Delegate])
        Dim d As [Delegate] = Nothing
        m_Handlers.TryGetValue(name, d)
        m_Handlers(name) = [Delegate].Combine(d, handler)
    End Sub

    Friend Sub RemoveComHandler(name As String, handler As [Delegate])
        Dim d As [Delegate] = Nothing
        If m_Handlers.TryGetValue(name, d) Then m_Handlers(name) = [Delegate].Remove(d, handler)
    End Sub

    ''' <summary>Raises an event the add-in subscribed to through the interface (e.g. Change).</summary>
    Protected Sub RaiseComEvent(name As String, ParamArray args() As Object)
        Dim d As [Delegate] = Nothing
        If m_Handlers.TryGetValue(name, d) AndAlso d IsNot Nothing Then
            Try
                d.DynamicInvoke(args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End If
    End Sub

    ''' <summary>The stand-in behind a proxy, or the value itself.</summary>
    Public Shared Function Unwrap(value As Object) As Object
        If value IsNot Nothing AndAlso RemotingServices.IsTransparentProxy(value) Then
            Dim rp As StandInProxy = TryCast(RemotingServices.GetRealProxy(value), StandInProxy)
            If rp IsNot Nothing Then Return rp.Target
        End If
        Return value
    End Function

    ''' <summary>The proxy for a stand-in (arrays too), or the value itself.</summary>
    Public Shared Function Wrap(value As Object) As Object
        Dim s As StandIn = TryCast(value, StandIn)
        If s IsNot Nothing Then Return s.Proxy()
        Dim a As Object() = TryCast(value, Object())
        If a IsNot Nothing Then
            Dim r(a.Length - 1) As Object
            For i As Integer = 0 To a.Length - 1
                r(i) = Wrap(a(i))
            Next
            Return r
        End If
        Return value
    End Function
End Class

''' <summary>Forwards the calls on the transparent proxy to the stand-in.</summary>
Friend NotInheritable Class StandInProxy
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Friend ReadOnly Target As StandIn

    Friend Sub New(target As StandIn)
        MyBase.New(target.GetType())
        Me.Target = target
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName
        Get
            Return Target.GetType().FullName
        End Get
        Set(value As String)
        End Set
    End Property

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return Target.StandsFor(fromType)
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim mc As IMethodCallMessage = DirectCast(msg, IMethodCallMessage)
        Dim mi As MethodInfo = DirectCast(mc.MethodBase, MethodInfo)
        Dim args As Object() = DirectCast(mc.Args.Clone(), Object())
        For i As Integer = 0 To args.Length - 1
            args(i) = StandIn.Unwrap(args(i))
        Next
        Try
            Dim result As Object = Forward(mi, args)
            For i As Integer = 0 To args.Length - 1
                args(i) = StandIn.Wrap(args(i))
            Next
            result = Adapt(StandIn.Wrap(result), mi.ReturnType)
            Return New ReturnMessage(result, args, args.Length, mc.LogicalCallContext, mc)
        Catch ex As TargetInvocationException
            Return New ReturnMessage(ex.InnerException, mc)
        Catch ex As Exception
            Return New ReturnMessage(ex, mc)
        End Try
    End Function

    Private Function Forward(mi As MethodInfo, args As Object()) As Object
        Dim name As String = mi.Name
        Dim t As Type = Target.GetType()

        If name = "GetEnumerator" Then
            Dim e As IEnumerator = DirectCast(t.GetMethod("GetEnumerator", Type.EmptyTypes).Invoke(Target, Nothing), IEnumerator)
            Dim items As New List(Of Object)
            While e.MoveNext()
                items.Add(StandIn.Wrap(e.Current))
            End While
            Return items.GetEnumerator()
        End If

        ' A member of the stand-in's own class (late binding, Object's members).
        If mi.DeclaringType.IsAssignableFrom(t) Then Return mi.Invoke(Target, args)

        Dim isGet As Boolean = name.StartsWith("get_")
        Dim isSet As Boolean = name.StartsWith("set_") OrElse name.StartsWith("let_")
        Dim member As String = If(isGet OrElse isSet, name.Substring(4), name)

        If name.StartsWith("add_") OrElse name.StartsWith("remove_") Then
            Dim m As MethodInfo = t.GetMethod(name)
            If m IsNot Nothing Then Return m.Invoke(Target, args)
            If name.StartsWith("add_") Then
                Target.AddComHandler(name.Substring(4), DirectCast(args(0), [Delegate]))
            Else
                Target.RemoveComHandler(name.Substring(7), DirectCast(args(0), [Delegate]))
            End If
            Return Nothing
        End If

        Const PUBLIC_INSTANCE As BindingFlags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
        For Each p As PropertyInfo In t.GetProperties(PUBLIC_INSTANCE)
            If Not String.Equals(p.Name, member, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim idx As ParameterInfo() = p.GetIndexParameters()
            If isSet Then
                If p.CanWrite AndAlso Fits(idx, args.Length - 1) Then
                    Dim index(args.Length - 2) As Object
                    Array.Copy(args, index, args.Length - 1)
                    p.SetValue(Target, Adapt(args(args.Length - 1), p.PropertyType), AdaptAll(index, idx))
                    Return Nothing
                End If
            ElseIf p.CanRead AndAlso Fits(idx, args.Length) Then
                Return p.GetValue(Target, AdaptAll(args, idx))
            End If
        Next

        If args.Length = If(isSet, 1, 0) Then
            Dim f As FieldInfo = t.GetField(member, PUBLIC_INSTANCE)
            If f IsNot Nothing Then
                If isSet Then
                    If Not f.IsInitOnly Then f.SetValue(Target, Adapt(args(0), f.FieldType)) : Return Nothing
                Else
                    Return f.GetValue(Target)
                End If
            End If
        End If

        For Each m As MethodInfo In t.GetMethods(PUBLIC_INSTANCE)
            If Not (String.Equals(m.Name, member, StringComparison.OrdinalIgnoreCase) OrElse m.Name = name) Then Continue For
            Dim ps As ParameterInfo() = m.GetParameters()
            If Not Fits(ps, args.Length) Then Continue For
            Dim callArgs As Object() = AdaptAll(args, ps)
            Dim result As Object = m.Invoke(Target, callArgs)
            For i As Integer = 0 To args.Length - 1
                If ps(i).ParameterType.IsByRef Then args(i) = callArgs(i)
            Next
            Return result
        Next

        Throw New NotImplementedException("The Visual Studio stand-in has no " & mi.DeclaringType.Name & "." & name & " (" & t.Name & ")")
    End Function

    Private Shared Function Fits(ps As ParameterInfo(), count As Integer) As Boolean
        If count > ps.Length Then Return False
        For i As Integer = count To ps.Length - 1
            If Not ps(i).IsOptional Then Return False
        Next
        Return True
    End Function

    Private Shared Function AdaptAll(args As Object(), ps As ParameterInfo()) As Object()
        Dim r(ps.Length - 1) As Object
        For i As Integer = 0 To ps.Length - 1
            If i >= args.Length OrElse args(i) Is Type.Missing Then
                Dim d As Object = If(ps(i).IsOptional, ps(i).DefaultValue, Nothing)
                If d Is DBNull.Value OrElse d Is Type.Missing Then d = Nothing
                r(i) = Adapt(d, ps(i).ParameterType)
            Else
                r(i) = Adapt(args(i), ps(i).ParameterType)
            End If
        Next
        Return r
    End Function

    ''' <summary>Converts a value to the type a member declares (numbers, enums).</summary>
    Friend Shared Function Adapt(value As Object, t As Type) As Object
        If t.IsByRef Then t = t.GetElementType()
        If t Is GetType(Void) Then Return Nothing
        If value Is Nothing OrElse value Is DBNull.Value Then
            If t.IsValueType Then Return Activator.CreateInstance(t)
            Return Nothing
        End If
        If t.IsInstanceOfType(value) Then Return value
        If t.IsEnum Then Return [Enum].ToObject(t, Convert.ChangeType(value, [Enum].GetUnderlyingType(t), CultureInfo.InvariantCulture))
        If TypeOf value Is IConvertible AndAlso (t.IsPrimitive OrElse t Is GetType(String) OrElse t Is GetType(Decimal)) Then
            Return Convert.ChangeType(value, t, CultureInfo.InvariantCulture)
        End If
        Return value
    End Function
End Class
