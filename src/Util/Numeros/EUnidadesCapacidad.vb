Namespace Util.Numeros

''' <summary>
''' Unidades de capacidad en base 1024. El valor de la unidad de 1024^n es n + 2.
''' </summary>
Public Enum EUnidadesCapacidad
  None = 0
  [Byte] = 2
  Kb = 3
  MB = 4
  GB = 5
  TB = 6
  PB = 7
  EB = 8
  ZB = 9
  YB = 10
End Enum

End Namespace
