Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's resources, from My Project\Resources.resx, which the build embeds as the
    ''' manifest resource LunaCal.Resources.resources.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' The ResourceManager that reads this assembly's resources.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LunaCal.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The culture the resources are looked up for; Nothing for the current UI culture.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        ''' The text of MoonMag.txt: the Moon's overall, field-of-view and peripheral magnitudes
        ''' for each degree of phase angle, read by clsHBody.Magnitude.
        ''' </summary>
        Friend ReadOnly Property MoonMag() As String
            Get
                Return ResourceManager.GetString("MoonMag", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
