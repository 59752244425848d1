''' <summary>
''' Holds the permission identifiers as string constants in "prefix:name" form, so callers check
''' against one shared spelling. Only SpravaZabezpeceni uses the Microsoft.LightSwitch.Security
''' prefix; the rest use LightSwitchApplication.
''' </summary>
Public Class Permissions
    Public Const SpravaZabezpeceni As String = "Microsoft.LightSwitch.Security:SecurityAdministration"
    Public Const SpravceAdres As String = "LightSwitchApplication:SpravceAdres"
    ''' <summary>
    ''' The stored name is SpravceBU, not the constant's own name.
    ''' </summary>
    Public Const SpravceBankovnichUctu As String = "LightSwitchApplication:SpravceBU"
    Public Const SpravceCiselniku As String = "LightSwitchApplication:SpravceCiselniku"
    Public Const SpravceZakazek As String = "LightSwitchApplication:SpravceZakazek"
    Public Const Ucetni As String = "LightSwitchApplication:Ucetni"
    ''' <summary>
    ''' The value ends in Reporting, unlike the constant name Prehledy.
    ''' </summary>
    Public Const Prehledy As String = "LightSwitchApplication:Reporting"
    Public Const SpravceKatalogu As String = "LightSwitchApplication:SpravceKatalogu"
    Public Const SpravceSkladu As String = "LightSwitchApplication:SpravceSkladu"
    Public Const SpravaSlozek As String = "LightSwitchApplication:SpravaSlozek"
    Public Const DokladyOD As String = "LightSwitchApplication:DokladyOD"
    Public Const Doklady As String = "LightSwitchApplication:Doklady"
End Class
