''' <summary>
''' Adaptador para las ventanas de usuarios. La presentación se delega en
''' <see cref="CatalogDetailLayout"/>.</summary>
Friend Module UserCatalogLayout
    ''' <summary>
    ''' This only forwards to CatalogDetailLayout.ApplyUser; it keeps no state of its own.
    ''' </summary>
    Friend Sub Apply(ByVal window As Form)
        CatalogDetailLayout.ApplyUser(window)
    End Sub
End Module
