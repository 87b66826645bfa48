/*
 * Defines two enums, each numbering its four members explicitly from zero to three.
 */
namespace alt
{
    /// <summary>
    /// Internal, so only this assembly can use it, unlike the public szin_adatb_e.
    /// </summary>
    internal enum control_prop
    {
        Write = 0,
        upgrade = 1,
        olvas = 2,
        ures = 3,
    }

    public enum szin_adatb_e
    {
        kell_szin = 0,
        kell_adatb = 1,
        kell_szin_adatb = 2,
        kell_szin_mas_user = 3,
    }

} /* namespace alt */
