Namespace GarroLor
''' <summary>
''' Values of BLDSTD PlateNutUse: 0 builds the base-plate nuts, 1 the top nuts, 両方 both, the
''' detail pass then choosing by its BX argument.
''' </summary>
Public Enum BoltCreateType
    両方 = 2
End Enum
End Namespace
