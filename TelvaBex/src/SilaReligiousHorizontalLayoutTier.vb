''' <summary>Width class of the horizontal religious card, from its logical breakpoints.</summary>
Public Enum SilaReligiousHorizontalLayoutTier
    Compact
    Medium
    Wide
End Enum
