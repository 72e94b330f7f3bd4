Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Namespace SOLRITOResultsTests

    ''' <summary>
    ''' Test input shaped like a kernel: an object of interface T whose members return the values
    ''' given by name (a delegate is called with the arguments of an indexed member); any other
    ''' member returns an empty object of its interface, an empty list or array, or the default.
    ''' </summary>
    Friend Class KernelResult
        Inherits RealProxy
        Implements IRemotingTypeInfo

        ''' <summary>
        ''' The proxied interface, which both CanCastTo and TypeName read.
        ''' </summary>
        Private ReadOnly m_type As Type
        ''' <summary>
        ''' Maps a member name to the value it returns; a delegate stored here is called instead of
        ''' being returned.
        ''' </summary>
        Private ReadOnly m_values As IDictionary(Of String, Object)

        Private Sub New(type As Type, values As IDictionary(Of String, Object))
            MyBase.New(type)
            m_type = type
            ' The values are copied into a case-insensitive dictionary, so "ucrit" finds "UCrit".
            ' Keys that differ only by case make this constructor throw ArgumentException.
            m_values = New Dictionary(Of String, Object)(values, StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>
        ''' Passing Nothing gives an empty dictionary, so every member falls back to the defaults in
        ''' Invoke.
        ''' </summary>
        Public Shared Function Create(Of T)(Optional values As IDictionary(Of String, Object) = Nothing) As T
            Return DirectCast(Create(GetType(T), If(values, New Dictionary(Of String, Object))), T)
        End Function

        Private Shared Function Create(type As Type, values As IDictionary(Of String, Object)) As Object
            ' The transparent proxy sends every call made on the interface to Invoke below.
            Return New KernelResult(type, values).GetTransparentProxy()
        End Function

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim methodCall = DirectCast(msg, IMethodCallMessage)
            Dim method = DirectCast(methodCall.MethodBase, MethodInfo)
            ' A property getter such as get_UCrit is looked up as "UCrit". An indexed get_Item(1)
            ' is looked up as "Item", and the Func stored there is called with 1. A setter keeps
            ' its set_ name, is not found, and returns Nothing.
            Dim name = If(method.Name.StartsWith("get_"), method.Name.Substring(4), method.Name)
            Dim value As Object = Nothing
            If m_values.TryGetValue(name, value) Then
                ' A name stored with the value Nothing returns Nothing, not an empty object; the
                ' ETAD test relies on this for SeismicResults.
                If TypeOf value Is [Delegate] Then value = DirectCast(value, [Delegate]).DynamicInvoke(methodCall.Args)
            Else
                Dim returnType = method.ReturnType
                ' An unknown array member returns an empty array of its element type, so loops
                ' over it run zero times.
                If returnType.IsArray Then
                    value = Array.CreateInstance(returnType.GetElementType(), 0)
                ElseIf returnType.IsGenericType AndAlso returnType.GetGenericTypeDefinition() Is GetType(IList(Of )) Then
                    value = Activator.CreateInstance(GetType(List(Of )).MakeGenericType(returnType.GetGenericArguments()))
                ElseIf returnType.IsInterface Then
                    value = Create(returnType, New Dictionary(Of String, Object))
                ElseIf returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then
                    value = Activator.CreateInstance(returnType)
                End If
            End If
            ' No out arguments are returned (Nothing, 0); only the value travels back to the
            ' caller.
            Return New ReturnMessage(value, Nothing, 0, methodCall.LogicalCallContext, methodCall)
        End Function

        Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            ' A cast succeeds for T itself and for any interface T inherits, and fails for
            ' anything else.
            Return fromType.IsAssignableFrom(m_type)
        End Function

        ''' <summary>
        ''' The setter ignores what it is given; the name always comes from the proxied interface.
        ''' </summary>
        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName
            Get
                Return m_type.FullName
            End Get
            Set(value As String)
            End Set
        End Property

    End Class

End Namespace
