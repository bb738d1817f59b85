' Defines the shared palette as public module fields, filled once when the module is first used:
' most are named colors tinted 40 to 80 percent toward white with GetLighterColor, and three alert
' colors are used as is.
Option Strict On
Option Explicit On
Option Infer On

Public Module CommonColors

    Public Color_Unit As Color = ColorFunctions.GetLighterColor(Color.PaleGreen, 40)

    Public Color_NOx As Color = ColorFunctions.GetLighterColor(Color.Khaki, 40)
    Public Color_SO2 As Color = ColorFunctions.GetLighterColor(Color.Coral, 40)
    Public Color_CO2 As Color = ColorFunctions.GetLighterColor(Color.YellowGreen, 40)
    Public Color_O2 As Color = ColorFunctions.GetLighterColor(Color.GreenYellow, 40)
    Public Color_Flow As Color = ColorFunctions.GetLighterColor(Color.Chocolate, 60)
    Public Color_Moisture As Color = ColorFunctions.GetLighterColor(Color.Aquamarine, 40)

    Public Color_GasPNG As Color = ColorFunctions.GetLighterColor(Color.PaleTurquoise, 40)
    Public Color_Gas2 As Color = ColorFunctions.GetLighterColor(Color.LightSteelBlue, 40)
    Public Color_Gas3 As Color = ColorFunctions.GetLighterColor(Color.SkyBlue, 40)

    Public Color_OilDSL As Color = ColorFunctions.GetLighterColor(Color.SandyBrown, 50)
    Public Color_Oil2 As Color = ColorFunctions.GetLighterColor(Color.BurlyWood, 50)

    ''' <summary>
    ''' Red and Gold match the default serious and warning colors held by the custom grid viewers.
    ''' </summary>
    Public Color_Serious As Color = Color.Red
    Public Color_Warning As Color = Color.Gold
    Public Color_Edited As Color = Color.Blue

    ''' <summary>
    ''' At 80 percent Blue (0,0,255) becomes (204,204,255).
    ''' </summary>
    Public Color_ZeroInjection As Color = ColorFunctions.GetLighterColor(Color.Blue, 80)
    Public Color_UpscaleInjection As Color = ColorFunctions.GetLighterColor(Color.Brown, 80)

End Module
