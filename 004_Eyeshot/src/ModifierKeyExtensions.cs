/// <summary>
/// Maps an Eyeshot modifierKeys value to an integer code. Ctrl, Alt and Shift give 10, 20 and 30,
/// the two-key combinations give 100 to 120, all three keys give 200, and None gives 0.
/// </summary>
internal static class ModifierKeyExtensions
{
    public static int ToModifierCode(this devDept.Eyeshot.modifierKeys keys)
    {
        switch (keys)
        {
            case devDept.Eyeshot.modifierKeys.None:
                return 0;
            case devDept.Eyeshot.modifierKeys.Ctrl:
                return 10;
            case devDept.Eyeshot.modifierKeys.Alt:
                return 20;
            case devDept.Eyeshot.modifierKeys.Shift:
                return 30;
            case devDept.Eyeshot.modifierKeys.CtrlAlt:
                return 100;
            case devDept.Eyeshot.modifierKeys.CtrlShift:
                return 110;
            case devDept.Eyeshot.modifierKeys.ShiftAlt:
                return 120;
            case devDept.Eyeshot.modifierKeys.CtrlShiftAlt:
                return 200;
            // Any value not matched above also gives 0, so the result cannot tell it apart from
            // None.
            default:
                return 0;
        }
    }
}
