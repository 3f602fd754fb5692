Namespace SelraVex
  ''' <summary>
  ''' A bit of Grid.AdditionalSettings: FontLineSpacing is the value 1.
  ''' </summary>
  Public Enum AdditionalSettingEnum As Integer
    FontLineSpacing = 1
  End Enum
End Namespace
