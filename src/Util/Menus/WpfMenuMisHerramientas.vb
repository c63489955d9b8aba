' Tools menu handlers that forward to the launchers; each returned ValidationResult is discarded,
' and only thrown exceptions reach the caller.
Imports WpfHash2012Gui.Util.Lanzar

Namespace Util.Menus
Friend NotInheritable Class WpfMenuMisHerramientas

  Private Sub New()
  End Sub

  Friend Shared Sub AccionMenuHerramientasCalculadora()
    WpfLanzarCalculadora.TryLanzarCalculadora()
  End Sub

  Friend Shared Sub AccionMenuHerramientasBlokDeNotas()
    WpfLanzarNotepad.TryLanzarNotepad()
  End Sub

  Friend Shared Sub AccionMenuHerramientasNavegador()
    WpfLanzarNavegador.TryLanzarNavegadorPorDefecto()
  End Sub

End Class
End Namespace
