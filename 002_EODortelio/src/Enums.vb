''' <summary>The orders of the "Add new from" lists.</summary>
Public Enum SortType
    SortByAddress
    SortByDescription
    SortByLastVisitDate
    SortByID
    SortByQty
End Enum

''' <summary>The shapes of the tooltips, as Options stores them.</summary>
Public Enum enmToolTipStyle
    ecsSquare = 1
    ecsRounded = 2
End Enum

''' <summary>What the certificate of a page's connection was found to be.</summary>
Public Enum CertificateType
    NoneOrValid
    Bad
End Enum
