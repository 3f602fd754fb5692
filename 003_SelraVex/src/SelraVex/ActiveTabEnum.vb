' Names three tab choices as Short codes, numbered zero through two.
Namespace SelraVex
  Public Enum ActiveTabEnum As Short
    Page = 0
    Margins = 1
    HeaderFooter = 2
  End Enum
End Namespace
