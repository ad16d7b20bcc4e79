Public Interface ISettings
    ''' <summary>
    ''' Exposes only Save, so holders cannot read or change settings values.
    ''' </summary>
    Sub Save()
End Interface
