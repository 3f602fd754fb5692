Namespace SelraVex
  ''' <summary>
  ''' A bit of Grid.AdditionalSettings: NoVerticalSizing is the value 32.
  ''' </summary>
  Public Enum OptionSettingsEnum As Integer
    NoVerticalSizing = 32
  End Enum
End Namespace
