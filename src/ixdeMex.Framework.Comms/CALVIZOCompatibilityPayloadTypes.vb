''' <summary>
''' IPayloadTypes implementation to convert typenames from the Comms dll to and from the names used by the older CGCFv2 dll.
''' </summary>
Public Class CALVIZOCompatibilityPayloadTypes
    Inherits CALVIZOPayloadTypes
    ''' <summary>
    ''' Maps a type to the name the older CGCFv2 side expects: the Comms namespace prefix is swapped
    ''' for the CGCFv2 one, and a closed generic's bracketed argument list is flattened to
    ''' colon-separated argument full names.
    ''' </summary>
    Overrides Function GetNameFromType(ByVal targetType As Type) As String
        Dim name As String = MyBase.GetNameFromType(targetType)
        If name.StartsWith("ixdeMex.Framework.Comms.CALVIZO") Then
            name = name.Replace("ixdeMex.Framework.Comms.CALVIZO", "ixdeMex.Framework.CGCFv2.CALVIZO")
        End If
        If targetType.IsGenericType Then
            Dim iBrace As Integer = name.IndexOf("["c)
            ' Open generic definitions have no "[" in their full name, so they come back with only
            ' the prefix swap.
            If iBrace <= 0 Then Return name
            Dim totalGenerics As String = String.Join(":", targetType.GetGenericArguments().Select(Function(x) x.FullName))
            ' For example, "Ns.Box`1[[System.Int32, mscorlib, ...]]" becomes
            ' "Ns.Box`1:System.Int32", which drops the assembly details.
            name = String.Format("{0}:{1}", name.Substring(0, iBrace), totalGenerics)
        End If
        Return name
    End Function
    ''' <summary>
    ''' Reverses GetNameFromType: the prefix goes back to Comms, and "Ns.Box`1:System.Int32" is
    ''' rebuilt as "Ns.Box`1[[System.Int32]]" before the base lookup.
    ''' </summary>
    Overrides Function GetTypeFromName(ByVal fullname As String) As Type
        If fullname.StartsWith("ixdeMex.Framework.CGCFv2.CALVIZO") Then
            fullname = fullname.Replace("ixdeMex.Framework.CGCFv2.CALVIZO", "ixdeMex.Framework.Comms.CALVIZO")
        End If
        Dim seperator As Integer = fullname.IndexOf(":"c)
        If seperator > 0 Then
            Dim arguments As String() = fullname.Substring(seperator + 1, fullname.Length - seperator - 1).Split(":"c)
            Dim totalGenerics As String = String.Join(",", arguments.Select(Function(x) $"[{x}]"))
            fullname = $"{fullname.Substring(0, seperator)}[{totalGenerics}]"
        End If
        Return MyBase.GetTypeFromName(fullname)
    End Function
End Class
