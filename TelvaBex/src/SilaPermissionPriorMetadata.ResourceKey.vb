Partial Public NotInheritable Class SilaPermissionPriorMetadata

    ' The TblSecurityDataScope.ResourceKey the record is stored under, rebuilt from its kind and
    ' fields as Parse checks it: "__sila_perm_meta/v1/fk/<instance>/<digest>" for an FK record.
    Public ReadOnly Property ResourceKey As String
        Get
            Dim canonicalKey = If(Kind = "MB" OrElse Kind = "MN", Fields("group"), If(Fields.ContainsKey("key"), Fields("key"), String.Empty))
            Dim instance = If(Fields.ContainsKey("u"), Fields("u"), If(Fields.ContainsKey("r"), Fields("r"), String.Empty))
            Return SilaPermissionPriorPolicy.StorageKey(Kind, canonicalKey, instance)
        End Get
    End Property
End Class
