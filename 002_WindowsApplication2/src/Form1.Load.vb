' Sets up the form when it loads. It fills a two-column table that pairs each four-character tag
' type code with a readable name, and it creates the helper forms. It also sizes the per-tag
' arrays and copies the tag type count and two menu check states into shared variables. All of
' this runs once, in Form1_Load, so the table and arrays exist from then on for any code that
' reads them.
Imports System.Globalization.CultureInfo

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its tag, name, nameoffset, offset, ident, size and fulltag arrays are allocated only in
    ''' Form1_Load, so they have no size until the form has loaded.
    ''' </summary>
    Dim this As metas
    Dim scnr As scenario
    Dim snd As sound
    Dim mod2 As model2

    ''' <summary>
    ''' Row i holds a type code in column 0 and its display name in column 1. Because the array is
    ''' declared as Object, readers get both values back as Object.
    ''' </summary>
    Dim tagtypes(,) As Object

    ''' <summary>
    ''' WithEvents means that any handler in the partial class marked Handles for these dialogs or
    ''' text boxes attaches automatically when the field is assigned.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents offset As System.Windows.Forms.TextBox
    Friend WithEvents ident As System.Windows.Forms.TextBox

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'TagTypes array (tag type, tag name)
        ReDim tagtypes(78, 1)
        ' The ReDim above sets upper bounds of 78 and 1, giving 79 rows by 2 columns, so adding a
        ' type means raising 78 and filling both columns. Rows are kept in case-insensitive
        ' alphabetical order of code. Shorter codes such as "fog ", "hmt " and "sky " carry a
        ' trailing space, so every code is exactly four characters and must match with the space
        ' included. Later, the first-dimension bound of 78 plus one gives tagtypecount = 79.
        tagtypes(0, 0) = "actr"
        tagtypes(1, 0) = "actv"
        tagtypes(2, 0) = "ant!"
        tagtypes(3, 0) = "antr"
        tagtypes(4, 0) = "bipd"
        tagtypes(5, 0) = "bitm"
        tagtypes(6, 0) = "coll"
        tagtypes(7, 0) = "colo"
        tagtypes(8, 0) = "cont"
        tagtypes(9, 0) = "ctrl"
        tagtypes(10, 0) = "deca"
        tagtypes(11, 0) = "DeLa"
        tagtypes(12, 0) = "devc"
        tagtypes(13, 0) = "devi"
        tagtypes(14, 0) = "dobc"
        tagtypes(15, 0) = "effe"
        tagtypes(16, 0) = "elec"
        tagtypes(17, 0) = "eqip"
        tagtypes(18, 0) = "flag"
        tagtypes(19, 0) = "fog "
        tagtypes(20, 0) = "font"
        tagtypes(21, 0) = "foot"
        tagtypes(22, 0) = "garb"
        tagtypes(23, 0) = "glw!"
        tagtypes(24, 0) = "grhi"
        tagtypes(25, 0) = "hmt "
        tagtypes(26, 0) = "hud#"
        tagtypes(27, 0) = "hudg"
        tagtypes(28, 0) = "item"
        tagtypes(29, 0) = "itmc"
        tagtypes(30, 0) = "jpt!"
        tagtypes(31, 0) = "lens"
        tagtypes(32, 0) = "lifi"
        tagtypes(33, 0) = "ligh"
        tagtypes(34, 0) = "lsnd"
        tagtypes(35, 0) = "mach"
        tagtypes(36, 0) = "matg"
        tagtypes(37, 0) = "metr"
        tagtypes(38, 0) = "mgs2"
        tagtypes(39, 0) = "mod2"
        tagtypes(40, 0) = "mode"
        tagtypes(41, 0) = "mply"
        tagtypes(42, 0) = "obje"
        tagtypes(43, 0) = "part"
        tagtypes(44, 0) = "pctl"
        tagtypes(45, 0) = "phys"
        tagtypes(46, 0) = "plac"
        tagtypes(47, 0) = "pphy"
        tagtypes(48, 0) = "proj"
        tagtypes(49, 0) = "rain"
        tagtypes(50, 0) = "sbsp"
        tagtypes(51, 0) = "scen"
        tagtypes(52, 0) = "scex"
        tagtypes(53, 0) = "schi"
        tagtypes(54, 0) = "scnr"
        tagtypes(55, 0) = "senv"
        tagtypes(56, 0) = "sgla"
        tagtypes(57, 0) = "shdr"
        tagtypes(58, 0) = "sky "
        tagtypes(59, 0) = "smet"
        tagtypes(60, 0) = "snd!"
        tagtypes(61, 0) = "snde"
        tagtypes(62, 0) = "soso"
        tagtypes(63, 0) = "sotr"
        tagtypes(64, 0) = "Soul"
        tagtypes(65, 0) = "spla"
        tagtypes(66, 0) = "ssce"
        tagtypes(67, 0) = "str#"
        tagtypes(68, 0) = "swat"
        tagtypes(69, 0) = "tagc"
        tagtypes(70, 0) = "trak"
        tagtypes(71, 0) = "udlg"
        tagtypes(72, 0) = "unhi"
        tagtypes(73, 0) = "unit"
        tagtypes(74, 0) = "ustr"
        tagtypes(75, 0) = "vehi"
        tagtypes(76, 0) = "weap"
        tagtypes(77, 0) = "wind"
        tagtypes(78, 0) = "wphi"
        ' Names line up with codes only by row index, so row 39 pairs "mod2" with "Model (PC)".
        ' Reordering either column on its own would mislabel the types.
        tagtypes(0, 1) = "Actor"
        tagtypes(1, 1) = "Actor Variant"
        tagtypes(2, 1) = "Antenna"
        tagtypes(3, 1) = "Animation Trigger"
        tagtypes(4, 1) = "Biped"
        tagtypes(5, 1) = "Bitmap"
        tagtypes(6, 1) = "Collision Model"
        tagtypes(7, 1) = "Color Group"
        tagtypes(8, 1) = "Contrail"
        tagtypes(9, 1) = "Control"
        tagtypes(10, 1) = "Decal"
        tagtypes(11, 1) = "UI Item"
        tagtypes(12, 1) = "Device Control"
        tagtypes(13, 1) = "Device"
        tagtypes(14, 1) = "Detail Object Collision"
        tagtypes(15, 1) = "Effect"
        tagtypes(16, 1) = "Lightning"
        tagtypes(17, 1) = "Equipment"
        tagtypes(18, 1) = "Flag"
        tagtypes(19, 1) = "Fog"
        tagtypes(20, 1) = "Font"
        tagtypes(21, 1) = "Material Effect"
        tagtypes(22, 1) = "Garbage"
        tagtypes(23, 1) = "Glow System"
        tagtypes(24, 1) = "Grenade HUD Interface"
        tagtypes(25, 1) = "HUD Message Text"
        tagtypes(26, 1) = "HUD Number"
        tagtypes(27, 1) = "HUD Globals"
        tagtypes(28, 1) = "Item"
        tagtypes(29, 1) = "Item Collection"
        tagtypes(30, 1) = "Damage"
        tagtypes(31, 1) = "Lens Flare"
        tagtypes(32, 1) = "Light Fixture"
        tagtypes(33, 1) = "Light"
        tagtypes(34, 1) = "Looping Sound"
        tagtypes(35, 1) = "Machine"
        tagtypes(36, 1) = "Game Globals"
        tagtypes(37, 1) = "Meter"
        tagtypes(38, 1) = "Light Volume"
        tagtypes(39, 1) = "Model (PC)"
        tagtypes(40, 1) = "Model (Xbox)"
        tagtypes(41, 1) = "Multiplayer Scenario"
        tagtypes(42, 1) = "Object"
        tagtypes(43, 1) = "Particle"
        tagtypes(44, 1) = "Particle System"
        tagtypes(45, 1) = "Physics"
        tagtypes(46, 1) = "Placeholder"
        tagtypes(47, 1) = "Point Physics"
        tagtypes(48, 1) = "Projectile"
        tagtypes(49, 1) = "Weather Particle System"
        tagtypes(50, 1) = "Structure BSP"
        tagtypes(51, 1) = "Scenery"
        tagtypes(52, 1) = "Shader Transparency Chicago Extended"
        tagtypes(53, 1) = "Shader Transparency Chicago"
        tagtypes(54, 1) = "Scenario"
        tagtypes(55, 1) = "Shader Environment"
        tagtypes(56, 1) = "Shader Transparency Glass"
        tagtypes(57, 1) = "Shader"
        tagtypes(58, 1) = "Sky"
        tagtypes(59, 1) = "Shader Transparency Meter"
        tagtypes(60, 1) = "Sound"
        tagtypes(61, 1) = "Sound Environment"
        tagtypes(62, 1) = "Shader Model"
        tagtypes(63, 1) = "Shader Transparency Generic"
        tagtypes(64, 1) = "UI Item Collection"
        tagtypes(65, 1) = "Shader Transparency Plasma"
        tagtypes(66, 1) = "Sound Scenery"
        tagtypes(67, 1) = "String List"
        tagtypes(68, 1) = "Shader Transparency Water"
        tagtypes(69, 1) = "Tag Collection"
        tagtypes(70, 1) = "Camera Track"
        tagtypes(71, 1) = "Unit Dialog"
        tagtypes(72, 1) = "Unit HUD Interface"
        tagtypes(73, 1) = "Unit"
        tagtypes(74, 1) = "Unicode String List"
        tagtypes(75, 1) = "Vehicle"
        tagtypes(76, 1) = "Weapon"
        tagtypes(77, 1) = "Wind"
        tagtypes(78, 1) = "Weapon HUD Interface"

        f1 = Me
        f4 = New Form4
        f5 = New Form5
        f7 = New Form7

        'DECLARE TAG CLASTS ARRAYS
        ReDim this.tag(10000)
        ReDim this.name(10000)
        ReDim this.nameoffset(10000)
        ReDim this.offset(10000)
        ReDim this.ident(10000)
        ReDim this.size(10000)
        ReDim this.fulltag(10000)
        ' identbytes gets an upper bound of 3, so it has four elements, indices 0 to 3.
        ReDim identbytes(3)
        ReDim reflex(10000)
        ReDim reflex2(10000)
        ' The depend and loneid groups are each three arrays sized to the same 10001 slots as the
        ' per-tag arrays above.
        ReDim depend(10000)
        ReDim dependname(10000)
        ReDim dependtag(10000)
        ReDim loneid(10000)
        ReDim loneidname(10000)
        ReDim loneidtag(10000)
        ' loadmap and TreeView1_AfterSelect take the first tagtypecount tree nodes as the types.
        tagtypecount = UBound(tagtypes) + 1
        ' Start with what the Options menu shows checked.
        showdepend = MenuItem9.Checked
        ' Both flags are read from the menu only here, at load, and this handler does not follow
        ' later changes to the check marks.
        showlone = MenuItem10.Checked
    End Sub

End Class
