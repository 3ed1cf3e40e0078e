''' <summary>
''' Finds the element type of a sequence type by reflection; the private constructor keeps it from
''' being instantiated. GetElementType asks FindIEnumerable for the IEnumerable(Of T) the type
''' implements and returns that T, or the type itself when none is found. The search treats String
''' as no sequence and maps arrays straight from their element type. It then tries each generic
''' argument T of a generic type, recurses into each implemented interface, and finally walks up the
''' base-type chain, stopping before Object. For example, List(Of Integer) gives Integer, and String
''' gives String.
''' </summary>
Friend NotInheritable Class TypeSystem

    Private Sub New()
    End Sub

    Friend Shared Function GetElementType(ByVal seqType As Type) As Type
        Dim ienum As Type = FindIEnumerable(seqType)
        If ienum Is Nothing Then
            Return seqType
        End If
        Return ienum.GetGenericArguments()(0)
    End Function

    Private Shared Function FindIEnumerable(ByVal seqType As Type) As Type
        If seqType Is Nothing OrElse seqType Is GetType(String) Then
            Return Nothing
        End If

        If seqType.IsArray Then
            Return GetType(IEnumerable(Of )).MakeGenericType(seqType.GetElementType())
        End If

        If seqType.IsGenericType Then

            For Each arg As Type In seqType.GetGenericArguments()

                Dim ienum As Type = GetType(IEnumerable(Of )).MakeGenericType(arg)
                If ienum.IsAssignableFrom(seqType) Then
                    Return ienum
                End If

            Next

        End If

        Dim ifaces As Type() = seqType.GetInterfaces()
        If ifaces IsNot Nothing AndAlso ifaces.Length > 0 Then

            For Each iface As Type In ifaces

                Dim ienum As Type = FindIEnumerable(iface)

                If ienum IsNot Nothing Then
                    Return ienum
                End If

            Next

        End If

        If seqType.BaseType IsNot Nothing AndAlso seqType.BaseType IsNot GetType(Object) Then
            Return FindIEnumerable(seqType.BaseType)
        End If
        Return Nothing
    End Function

End Class
