' Turns lambda expressions that name properties into PropertyInfo objects, member names, dotted
' paths, object chains and compiled getters and setters. The Extract methods take a lambda body
' apart: they unwrap a Convert node and follow MemberExpression nodes back toward the root, which
' is the lambda parameter or a constant such as Me. GetMemberName, GetChainValue and
' GetPropertyChain walk that chain by recursion. The getter and setter builders assemble new trees
' and compile them with Expression.Lambda. PropertyTarget and PropertyTargetV2 carry the results.
Imports System.Linq.Expressions
Imports System.Reflection

Namespace Utilities
    Public Class PropertyHelper
        ''' <summary>
        ''' Takes a parameterless lambda such as () =&gt; Me.Name; its body is not unwrapped, so it
        ''' must itself be the member access.
        ''' </summary>
        Public Shared Function ExtractPropertyInfo(Of T)(propertyExpression As Expression(Of Func(Of T))) As PropertyInfo
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Dim memberExpression As MemberExpression = TryCast(propertyExpression.Body, MemberExpression)

            If memberExpression Is Nothing Then
                Throw New ArgumentException("The expression is not a member access expression.", "propertyExpression")
            End If

            ' A field access passes the member check but is refused at this point.
            Dim prop As PropertyInfo = TryCast(memberExpression.Member, PropertyInfo)

            If prop Is Nothing Then
                Throw New ArgumentException("The member access expression does not access a property.", "propertyExpression")
            End If

            ' The property needs a get accessor, because the static test below reads it.
            Dim getMethod As MethodInfo = prop.GetMethod

            If getMethod.IsStatic Then
                Throw New ArgumentException("The referenced property is a static property.", "propertyExpression")
            End If

            Return prop
        End Function

        ''' <summary>
        ''' Returns the last member's name, or with compound True the dotted chain: () =&gt; Me.A.B
        ''' gives "B", or "A.B". Fields are named as readily as properties.
        ''' </summary>
        Public Shared Function ExtractPropertyName(Of T)(propertyExpression As Expression(Of Func(Of T)), Optional compound As Boolean = False) As String
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Return GetMemberName(propertyExpression.Body, compound)
        End Function

        ''' <summary>
        ''' The lambda takes the instance as its argument, as in Function(x) x.Name, and returns
        ''' Object.
        ''' </summary>
        Public Shared Function ExtractPropertyInfo(Of T)(propertyExpression As Expression(Of Func(Of T, Object))) As PropertyInfo
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Dim body As LambdaExpression = propertyExpression
            Dim memberExpression As MemberExpression = Nothing

            ' A value-type property returned as Object is wrapped in a Convert node. Any unary
            ' node is unwrapped once here, and its operand must be the member access.
            If TypeOf body.Body Is UnaryExpression Then
                memberExpression = TryCast(CType(body.Body, UnaryExpression).Operand, MemberExpression)
            Else
                memberExpression = TryCast(body.Body, MemberExpression)
            End If

            If memberExpression Is Nothing Then
                Throw New ArgumentException("The expression is not a member access expression.", "propertyExpression")
            End If

            Dim prop As PropertyInfo = TryCast(memberExpression.Member, PropertyInfo)

            If prop Is Nothing Then
                Throw New ArgumentException("The member access expression does not access a property.", "propertyExpression")
            End If

            Dim getMethod As MethodInfo = prop.GetMethod

            If getMethod.IsStatic Then
                Throw New ArgumentException("The referenced property is a static property.", "propertyExpression")
            End If

            Return prop
        End Function

        ''' <summary>
        ''' Works like the parameterless overload; GetMemberName skips a Convert wrapper on the
        ''' body.
        ''' </summary>
        Public Shared Function ExtractPropertyName(Of T)(propertyExpression As Expression(Of Func(Of T, Object)), Optional compound As Boolean = False) As String
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Return GetMemberName(propertyExpression.Body, compound)
        End Function

        ''' <summary>
        ''' Applies the same unwrap and checks as the Func(Of T, Object) overload, with the result
        ''' type left as TProperty.
        ''' </summary>
        Public Shared Function ExtractPropertyInfo(Of T, TProperty)(propertyExpression As Expression(Of Func(Of T, TProperty))) As PropertyInfo
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Dim body As LambdaExpression = propertyExpression
            Dim memberExpression As MemberExpression = Nothing

            If TypeOf body.Body Is UnaryExpression Then
                memberExpression = TryCast(CType(body.Body, UnaryExpression).Operand, MemberExpression)
            Else
                memberExpression = TryCast(body.Body, MemberExpression)
            End If

            If memberExpression Is Nothing Then
                Throw New ArgumentException("The expression is not a member access expression.", "propertyExpression")
            End If

            Dim prop As PropertyInfo = TryCast(memberExpression.Member, PropertyInfo)

            If prop Is Nothing Then
                Throw New ArgumentException("The member access expression does not access a property.", "propertyExpression")
            End If

            Dim getMethod As MethodInfo = prop.GetMethod

            If getMethod.IsStatic Then
                Throw New ArgumentException("The referenced property is a static property.", "propertyExpression")
            End If

            Return prop
        End Function

        Public Shared Function ExtractPropertyName(Of T, TProperty)(propertyExpression As Expression(Of Func(Of T, TProperty)), Optional compound As Boolean = False) As String
            If propertyExpression Is Nothing Then
                Throw New ArgumentNullException("propertyExpression")
            End If

            Return GetMemberName(propertyExpression.Body, compound)
        End Function

        ''' <summary>
        ''' Resolves the name by recursion. A member access yields its member's name, and when
        ''' compound is set and the parent is also a member access, the parent's path comes first
        ''' with a dot. A Convert node is passed through, and any other node throws
        ''' InvalidOperationException.
        ''' </summary>
        Private Shared Function GetMemberName(expression As Expression, compound As Boolean) As String
            Dim memberExpression As MemberExpression = TryCast(expression, MemberExpression)

            If memberExpression IsNot Nothing Then
                ' For a static member the parent expression is Nothing, so compound must be False
                ' there.
                If compound AndAlso memberExpression.Expression.NodeType = ExpressionType.MemberAccess Then
                    Return GetMemberName(memberExpression.Expression, True) & "." & Convert.ToString(memberExpression.Member.Name)
                Else
                    Return memberExpression.Member.Name
                End If
            End If

            Dim unaryExpression As UnaryExpression = TryCast(expression, UnaryExpression)

            If unaryExpression Is Nothing Then
                Throw New InvalidOperationException([String].Format("Could not determine member from {0}", expression))
            End If

            If unaryExpression.NodeType <> ExpressionType.Convert Then
                Throw New InvalidOperationException([String].Format("Cannot interpret member from {0}", expression))
            End If

            ' This passes compound on, so x => CObj(x.A.Count) gives "Count", or "A.Count" when
            ' compound is True.
            Return GetMemberName(unaryExpression.Operand, compound)
        End Function

        ''' <summary>
        ''' Gets the property path for a lambda expression
        ''' </summary>
        ''' <typeparam name="T">Destination type</typeparam>
        ''' <typeparam name="TProperty">Property type</typeparam>
        ''' <param name="propertyExpression">Property expression to retrieve path for</param>
        ''' <returns>The retrieved path</returns>
        Public Shared Function ExtractPropertyPath(Of T, TProperty)(propertyExpression As Expression(Of Func(Of T, TProperty))) As String
            ' Names are pushed from the last member back to the first. Stack.ToArray lists the
            ' last push first, so x => x.A.B pushes "B" then "A" and joins to "A.B".
            Dim pathList As New Stack(Of String)
            Dim body As Expression = propertyExpression.Body

            ' The walk ends at the parameter, at a constant root such as Me, or at Nothing after a
            ' static member; none of these adds a name. A Convert node, a call or an indexer
            ' throws instead.
            While body IsNot Nothing AndAlso
                  Not TypeOf body Is ParameterExpression AndAlso
                  Not TypeOf body Is ConstantExpression

                Dim mex As MemberExpression = TryCast(body, MemberExpression)
                If mex Is Nothing Then
                    Throw New ArgumentException("The selector body must contain only property or field access expressions")
                End If

                pathList.Push(mex.Member.Name)
                body = mex.Expression

            End While

            Return String.Join(".", pathList.ToArray())
        End Function

        ''' <summary>
        ''' For () =&gt; Me.A.B the result is (Me, Me.A, "B"). Target is the object that holds the
        ''' last member, so for () =&gt; Me.A.B.C it is Me.A.B. Every member before the last must be
        ''' a property for GetValue to be read.
        ''' </summary>
        Public Shared Function ExtractLastPropertyTarget(Of T)(propertyExpression As Expression(Of Func(Of T))) As PropertyTarget
            Dim ex As MemberExpression = TryCast(propertyExpression.Body, MemberExpression)

            If ex Is Nothing Then
                Throw New ArgumentException("The selector body must contain only property or field access expressions")
            End If

            ' The name is taken from the body's own member before ex is moved back along the
            ' chain.
            Dim propName As String = ex.Member.Name

            ' Travel up the member expression until we reach the last element
            ' before the root parameter expression (ie U => U.B.C --> B.C)
            While TypeOf ex.Expression Is MemberExpression
                ex = DirectCast(ex.Expression, MemberExpression)
            End While

            ' If this fails, something fishy is going on
            Dim ce As ConstantExpression = TryCast(ex.Expression, ConstantExpression)
            If ce Is Nothing Then
                Throw New ArgumentException("Could not find expression source")
            End If

            ' The constant's value is the root object, for example Me, and it becomes Source.
            Dim targetObject As Object = ce.Value

            Dim targetProperty As Object = Nothing
            ' ex is still the body only when the chain has one member, as in () => Me.Name, and
            ' then Target and Source are the same object.
            If ex Is propertyExpression.Body Then
                'still compiling the top-level property
                targetProperty = targetObject
            Else
                'might still be compiling a parent object's property, let's get that
                targetProperty = GetChainValue(DirectCast(propertyExpression.Body, MemberExpression).Expression, targetObject)
            End If

            Return New PropertyTarget(targetObject, targetProperty, propName)
        End Function

        ''' <summary>
        ''' Works like the parameterless overload, but source replaces whatever ends the chain, so x
        ''' =&gt; x.A.B with source s gives (s, s.A, "B").
        ''' </summary>
        Public Shared Function ExtractLastPropertyTarget(Of TSource, TValue)(source As TSource, propertyExpression As Expression(Of Func(Of TSource, TValue))) As PropertyTarget
            Dim ex As MemberExpression = TryCast(propertyExpression.Body, MemberExpression)

            If ex Is Nothing Then
                Throw New ArgumentException("The selector body must contain only property or field access expressions")
            End If

            Dim propName As String = ex.Member.Name
            ' Travel up the member expression until we reach the last element
            ' before the root parameter expression (ie U => U.B.C --> B.C)
            While TypeOf ex.Expression Is MemberExpression
                ex = DirectCast(ex.Expression, MemberExpression)
            End While

            Dim targetProperty As Object = Nothing
            If ex Is propertyExpression.Body Then
                'still compiling the top-level property
                targetProperty = source
            Else
                'might still be compiling a parent object's property, let's get that
                targetProperty = GetChainValue(DirectCast(propertyExpression.Body, MemberExpression).Expression, source)
            End If

            Return New PropertyTarget(source, targetProperty, propName)
        End Function

        ''' <summary>
        ''' Reads the value of a member chain, with root standing for the chain's first node.
        ''' </summary>
        Private Shared Function GetChainValue(expression As Expression, root As Object) As Object
            ' Recurses to the start of the chain before reading, so values are read root first:
            ' for Me.A.B with root r it reads A from r and then B from that. A Nothing value
            ' partway along makes GetValue throw.
            Dim member As MemberExpression = TryCast(expression, MemberExpression)
            If member Is Nothing Then
                Return root
            End If
            Return TryCast(member.Member, PropertyInfo).GetValue(GetChainValue(member.Expression, root))
        End Function

        ''' <summary>
        ''' Accepts a member access, optionally inside Convert. For x =&gt; x.A.B the result names
        ''' A, its Child names B, and B's Child is Nothing.
        ''' </summary>
        Public Shared Function ExtractPropertyChain(Of TSource, TValue)(propertyExpression As Expression(Of Func(Of TSource, TValue))) As PropertyTargetV2
            Dim ex As MemberExpression = TryCast(propertyExpression.Body, MemberExpression)
            If ex Is Nothing Then
                Dim uex As UnaryExpression = TryCast(propertyExpression.Body, UnaryExpression)
                If uex IsNot Nothing Then
                    ' Other unary nodes throw InvalidOperationException, while a body that is
                    ' neither unary nor a member access fails the ArgumentException check below.
                    If uex.NodeType <> ExpressionType.Convert Then
                        Throw New InvalidOperationException([String].Format("Cannot interpret member from {0}", propertyExpression.Body))
                    End If
                    ex = TryCast(uex.Operand, MemberExpression)
                End If
            End If
            If ex Is Nothing Then
                Throw New ArgumentException("The selector body must contain only property or field access expressions")
            End If
            Return GetPropertyChain(ex, Nothing)
        End Function

        ''' <summary>
        ''' Builds the chain from the member that is read last back toward the root. Each call makes
        ''' the chain built so far the Child of its parent member, so the outermost call returns the
        ''' member nearest the root.
        ''' </summary>
        Private Shared Function GetPropertyChain(memberExpr As MemberExpression, child As PropertyTargetV2) As PropertyTargetV2
            Dim propName As String = memberExpr.Member.Name

            Dim pc As New PropertyTargetV2(propName, memberExpr, child)
            ' Recursion stops at the first parent that is not a member access, such as the
            ' parameter, a constant, or Nothing for a static member.
            If TypeOf memberExpr.Expression Is MemberExpression Then
                pc = GetPropertyChain(DirectCast(memberExpr.Expression, MemberExpression), pc)
            End If
            Return pc
        End Function

        ''' <summary>
        ''' Follows member accesses to their root and returns it if it is a lambda parameter; a
        ''' constant root gives Nothing.
        ''' </summary>
        Private Shared Function GetParameterExpression(expression As Expression) As ParameterExpression

            While expression.NodeType = ExpressionType.MemberAccess
                expression = DirectCast(expression, MemberExpression).Expression
            End While
            If expression.NodeType = ExpressionType.Parameter Then
                Return DirectCast(expression, ParameterExpression)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Gets a setter action of the given propertyExpression
        ''' </summary>
        Public Shared Function ExtractPropertySetter(Of T)(propertyExpression As Expression(Of Func(Of T, Object))) As Action(Of T, Object)
            ' The returned setter converts the Object value to the property type on each call, so
            ' a value of the wrong type throws InvalidCastException then.
            Return GetValueSetter(Of T)(PropertyHelper.ExtractPropertyInfo(Of T)(propertyExpression))
        End Function

        ''' <summary>
        ''' Creates an anonymous get accessor for a given T type and property name
        ''' </summary>
        ''' <typeparam name="TObject">target type</typeparam>
        ''' <typeparam name="TProperty">property type</typeparam>
        ''' <param name="propertyName">Property name</param>
        ''' <returns>The anonymous method</returns>
        Public Shared Function GetPropGetter(Of TObject, TProperty)(propertyName As String) As Func(Of TObject, TProperty)
            ' Expression.Property looks up propertyName on TObject and throws ArgumentException if
            ' no such property exists. A value-type property needs TProperty to be exactly its
            ' type for the lambda to build. Nothing is cached, so each call compiles again.
            Dim obj As ParameterExpression = Expression.Parameter(GetType(TObject), "value")
            Return Expression.Lambda(Of Func(Of TObject, TProperty))(Expression.[Property](obj, propertyName), obj).Compile()
        End Function

        ''' <summary>
        ''' Creates an anonymous set accessor for a given T type and property name
        ''' </summary>
        ''' <typeparam name="TObject">target type</typeparam>
        ''' <typeparam name="TProperty">property type</typeparam>
        ''' <param name="propertyName">Property name</param>
        ''' <returns>The anonymous method</returns>
        Public Shared Function GetPropSetter(Of TObject, TProperty)(propertyName As String) As Action(Of TObject, TProperty)
            ' The property must be writable for Assign. For a Structure TObject the delegate
            ' receives a copy, so the assignment does not reach the caller's value.
            Dim obj As ParameterExpression = Expression.Parameter(GetType(TObject))
            Dim input As ParameterExpression = Expression.Parameter(GetType(TProperty), propertyName)
            Return Expression.Lambda(Of Action(Of TObject, TProperty))(Expression.Assign(Expression.[Property](obj, propertyName), input), obj, input).Compile()
        End Function

        ''' <summary>
        ''' Gets a get accessor for given propertyInfo
        ''' </summary>
        Public Shared Function GetValueGetter(Of T)(propertyInfo As PropertyInfo) As Func(Of T, Object)
            ' T must be the declaring type itself; a derived T, or a property inherited from a
            ' base type, throws ArgumentException.
            If GetType(T) IsNot propertyInfo.DeclaringType Then
                Throw New ArgumentException()
            End If
            Dim instance As ParameterExpression = Expression.Parameter(propertyInfo.DeclaringType, "i")
            ' TypeAs boxes a value-type result and passes a reference result through. The built
            ' lambda is typed Func(Of T, Object), so the CType matches.
            Dim propertyAccess As UnaryExpression = Expression.TypeAs(Expression.[Property](instance, propertyInfo), GetType(Object))
            Return CType(Expression.Lambda(propertyAccess, instance).Compile(), Func(Of T, Object))
        End Function

        ''' <summary>
        ''' Gets a get accessor for given propertyInfo without generic
        ''' </summary>
        Public Shared Function GetValueGetter(propertyInfo As PropertyInfo) As Func(Of Object, Object)
            ' The Object argument is cast to the declaring type inside the delegate, so an
            ' argument of another type throws InvalidCastException when called, and the result is
            ' boxed to Object.
            Dim instance As ParameterExpression = Expression.Parameter(GetType(Object), "i")
            Dim propertyAccess As UnaryExpression = Expression.Convert(Expression.[Property](Expression.Convert(instance, propertyInfo.DeclaringType), propertyInfo), GetType(Object))
            Return CType(Expression.Lambda(propertyAccess, instance).Compile(), Func(Of Object, Object))
        End Function

        ''' <summary>
        ''' Gets a typed accessor
        ''' </summary>
        Public Shared Function GetValueGetter(Of TObject, TProperty)(propertyInfo As PropertyInfo) As Func(Of TObject, TProperty)
            ' There is no type check here. The built delegate is Func(Of DeclaringType,
            ' PropertyType), so the CType succeeds only for those exact types or, with reference
            ' types, the variance Func allows; otherwise it throws InvalidCastException.
            Dim instance As ParameterExpression = Expression.Parameter(propertyInfo.DeclaringType, "i")
            Dim propertyAccess As MemberExpression = Expression.[Property](instance, propertyInfo)
            Return CType(Expression.Lambda(propertyAccess, instance).Compile(), Func(Of TObject, TProperty))
        End Function

        ''' <summary>
        ''' Gets the setter of given propertyExpression
        ''' </summary>
        Public Shared Function GetValueSetter(Of T, TProperty)(propertyExpression As Expression(Of Func(Of T, TProperty))) As Action(Of T, TProperty)
            ' Boxes the TProperty value into the Object-typed setter, which converts it back. T
            ' must still be the declaring type.
            Dim setter As Action(Of T, Object) = GetValueSetter(Of T)(PropertyHelper.ExtractPropertyInfo(Of T, TProperty)(propertyExpression))
            Return Sub(target As T, value As TProperty) setter(target, value)
        End Function

        ''' <summary>
        ''' Gets a setter for given propertyInfo
        ''' </summary>
        Public Shared Function GetValueSetter(Of T)(propertyInfo As PropertyInfo) As Action(Of T, Object)
            ' The same exact-type rule as in GetValueGetter(Of T) applies, and the property needs
            ' a set accessor for SetMethod.
            If GetType(T) IsNot propertyInfo.DeclaringType Then
                Throw New ArgumentException()
            End If
            Dim instance As ParameterExpression = Expression.Parameter(propertyInfo.DeclaringType, "i")
            Dim argument As ParameterExpression = Expression.Parameter(GetType(Object), "a")
            ' Convert unboxes or casts the Object argument to the property type each time the
            ' setter runs.
            Dim setterCall As MethodCallExpression = Expression.Call(instance, propertyInfo.SetMethod, Expression.Convert(argument, propertyInfo.PropertyType))
            Return Expression.Lambda(Of Action(Of T, Object))(setterCall, instance, argument).Compile()
        End Function

        ''' <summary>
        ''' Visits all nodes of an expression and returns expression chain as a list of expressions
        ''' </summary>
        Public Shared Function GetExpressionChain(This As Expression) As IEnumerable(Of Expression)
            ' Walks from the node read last back to the lambda parameter, one entry per member
            ' access or indexer, then reverses so the list starts at the root. Each node whose
            ' parent is not the parameter is rebuilt over a new parameter of the parent's type.
            ' For x => x.A.B the list is x.A, then p.B with p typed as A's type. Pass the lambda's
            ' Body; a lambda node or a constant root throws NotSupportedException.
            Dim chain As New List(Of Expression)()
            Dim current As Expression = This
            While current.NodeType <> ExpressionType.Parameter
                Select Case current.NodeType
                    Case ExpressionType.MemberAccess
                        Dim member As MemberExpression = DirectCast(current, MemberExpression)
                        If member.Expression.NodeType <> ExpressionType.Parameter Then
                            Dim parameterParent As Expression = GetParent(member)
                            chain.Add(member.Update(Expression.Parameter(parameterParent.Type)))
                        Else
                            chain.Add(member)
                        End If
                        current = member.Expression
                        Exit Select
                    Case ExpressionType.Index
                        Dim indexer As IndexExpression = DirectCast(current, IndexExpression)
                        If indexer.[Object].NodeType <> ExpressionType.Parameter Then
                            Dim parameterParent As Expression = GetParent(indexer)
                            ' The indexer keeps its original argument expressions; only its object
                            ' is replaced.
                            chain.Add(indexer.Update(Expression.Parameter(parameterParent.Type), indexer.Arguments))
                        Else
                            chain.Add(indexer)
                        End If
                        current = indexer.[Object]
                        Exit Select
                    Case Else
                        Throw New NotSupportedException([String].Format("Unsupported expression type: '{0}'", current.NodeType))
                End Select
            End While
            chain.Reverse()
            Return chain
        End Function

        ''' <summary>
        ''' Returns the object that a member access or an indexer reads from; any other node kind
        ''' throws NotSupportedException.
        ''' </summary>
        Public Shared Function GetParent(expression As Expression) As Expression
            Select Case expression.NodeType
                Case ExpressionType.MemberAccess
                    Return DirectCast(expression, MemberExpression).Expression
                Case ExpressionType.Index
                    Return DirectCast(expression, IndexExpression).[Object]
                Case Else
                    Throw New NotSupportedException([String].Format("Unsupported expression type: '{0}'", expression.NodeType))
            End Select
        End Function
        ''' <summary>
        ''' Builds the assignment of a value to the property that propertyExpression reads; the
        ''' property must have a setter.
        ''' </summary>
        Public Shared Function CreateSetter(Of T, TProperty)(propertyExpression As Expression(Of Func(Of T, TProperty))) As Expression(Of Action(Of T, TProperty))
            ' Reuses the getter's body and its parameter, so x => x.Name becomes (x, value) =>
            ' x.Name = value. The tree is returned without compiling, and Assign throws
            ' ArgumentException if the body is not writable, such as a Convert node.
            Dim value = Expression.Parameter(GetType(TProperty), "value")
            Return Expression.Lambda(Of Action(Of T, TProperty))(Expression.Assign(propertyExpression.Body, value), propertyExpression.Parameters(0), value)
        End Function

    End Class

    ''' <summary>
    ''' Models a single property target and its name
    ''' </summary>
    Public Class PropertyTarget

        ''' <summary>
        ''' The root the chain was read from: the constant captured in the lambda, or the source
        ''' passed to ExtractLastPropertyTarget.
        ''' </summary>
        Public ReadOnly Property Source As Object

        ''' <summary>
        ''' Target object containing the property
        ''' </summary>
        Public ReadOnly Property Target As Object

        ''' <summary>
        ''' The name of the target property
        ''' </summary>
        Public ReadOnly Property PropertyName As String


        Public Sub New(source As Object, target As Object, propertyName As String)
            Me._Source = source
            Me._Target = target
            Me._PropertyName = propertyName
        End Sub

    End Class

    ''' <summary>
    ''' Weird but then again this should not be used un public method
    ''' </summary>
    Public Class PropertyTargetV2
        ''' <summary>
        ''' The name of the target property
        ''' </summary>
        Public ReadOnly Property PropertyName As String

        ''' <summary>
        ''' This and PropertyInfo are read from MemberExpression on each access, and both give
        ''' Nothing when the member is a field.
        ''' </summary>
        Public ReadOnly Property PropertyType As Type
            Get
                Return PropertyInfo?.PropertyType
            End Get
        End Property

        Public ReadOnly Property PropertyInfo As PropertyInfo
            Get
                Return TryCast(Me.MemberExpression.Member, PropertyInfo)
            End Get
        End Property

        Public ReadOnly Property MemberExpression As MemberExpression

        ''' <summary>
        ''' The member read from this one's value, such as B below A for x =&gt; x.A.B; Nothing on
        ''' the member read last.
        ''' </summary>
        Public ReadOnly Property Child As PropertyTargetV2

        Public Sub New(propertyName As String, memberExp As MemberExpression, child As PropertyTargetV2)
            Me._PropertyName = propertyName
            Me._MemberExpression = memberExp
            Me._Child = child
        End Sub

    End Class
End Namespace
