''' <summary>
''' Valida un objeto y devuelve un <see cref="System.Windows.Controls.ValidationResult"/>
''' </summary>
Friend Interface IValidationRule

    Function Validate(ByVal value As Object, ByVal cultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult

End Interface
