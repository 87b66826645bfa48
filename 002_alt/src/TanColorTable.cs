using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace alt
{
    /// <summary>
    /// The colour table behind every tool, menu and status strip renderer of szin_adatb_path: its
    /// tanRGB palette, which ToolStript_beallit writes and reads for the table color_Tabla_Azon (0
    /// menu, 100 tool strip, 101 status strip), is what the renderer paints with, unless
    /// useColorTable asks for ProfessionalColorTable's own colours.
    /// </summary>
    public class TanColorTable : ProfessionalColorTable
    {
        public enum KnownColors
        {
            ButtonPressedGradientBegin,
            ButtonPressedGradientMiddle,
            ButtonPressedGradientEnd,
            ButtonSelectedGradientBegin,
            ButtonSelectedGradientMiddle,
            ButtonSelectedGradientEnd,
            ImageMarginGradientBegin,
            ImageMarginGradientMiddle,
            ImageMarginGradientEnd,
            MenuBorder,
            MenuItemPressedGradientBegin,
            MenuItemPressedGradientMiddle,
            MenuItemPressedGradientEnd,
            MenuItemSelected,
            MenuStripGradientBegin,
            MenuStripGradientEnd,
            SeparatorDark,
            SeparatorLight,
            ToolStripBorder,
            ToolStripDropDownBackground,
        }

        public Dictionary<KnownColors, Color> tanRGB = new Dictionary<KnownColors, Color>();
        public byte color_Tabla_Azon = 0;
        public bool useColorTable = false;

        public TanColorTable()
        {
            InitTanLunaColors(ref tanRGB);
        }

        /// <summary>Fills every entry with the tan palette.</summary>
        public void InitTanLunaColors(ref Dictionary<KnownColors, Color> rgbTable)
        {
            rgbTable[KnownColors.ButtonPressedGradientBegin] = Color.FromArgb(226, 209, 168);
            rgbTable[KnownColors.ButtonPressedGradientMiddle] = Color.FromArgb(214, 194, 146);
            rgbTable[KnownColors.ButtonPressedGradientEnd] = Color.FromArgb(201, 178, 125);
            rgbTable[KnownColors.ButtonSelectedGradientBegin] = Color.FromArgb(246, 236, 207);
            rgbTable[KnownColors.ButtonSelectedGradientMiddle] = Color.FromArgb(240, 226, 189);
            rgbTable[KnownColors.ButtonSelectedGradientEnd] = Color.FromArgb(233, 215, 170);
            rgbTable[KnownColors.ImageMarginGradientBegin] = Color.FromArgb(250, 248, 240);
            rgbTable[KnownColors.ImageMarginGradientMiddle] = Color.FromArgb(238, 232, 214);
            rgbTable[KnownColors.ImageMarginGradientEnd] = Color.FromArgb(222, 212, 186);
            rgbTable[KnownColors.MenuBorder] = Color.FromArgb(150, 132, 96);
            rgbTable[KnownColors.MenuItemPressedGradientBegin] = Color.FromArgb(236, 228, 204);
            rgbTable[KnownColors.MenuItemPressedGradientMiddle] = Color.FromArgb(226, 214, 184);
            rgbTable[KnownColors.MenuItemPressedGradientEnd] = Color.FromArgb(214, 199, 162);
            rgbTable[KnownColors.MenuItemSelected] = Color.FromArgb(242, 230, 196);
            rgbTable[KnownColors.MenuStripGradientBegin] = Color.FromArgb(244, 240, 228);
            rgbTable[KnownColors.MenuStripGradientEnd] = Color.FromArgb(224, 214, 190);
            rgbTable[KnownColors.SeparatorDark] = Color.FromArgb(176, 160, 126);
            rgbTable[KnownColors.SeparatorLight] = Color.FromArgb(255, 252, 244);
            rgbTable[KnownColors.ToolStripBorder] = Color.FromArgb(182, 166, 130);
            rgbTable[KnownColors.ToolStripDropDownBackground] = Color.FromArgb(252, 250, 244);
        }

        Color Szin(KnownColors k, Color eredeti)
        {
            return useColorTable ? eredeti : tanRGB[k];
        }

        public override Color ButtonPressedGradientBegin { get { return Szin(KnownColors.ButtonPressedGradientBegin, base.ButtonPressedGradientBegin); } }
        public override Color ButtonPressedGradientMiddle { get { return Szin(KnownColors.ButtonPressedGradientMiddle, base.ButtonPressedGradientMiddle); } }
        public override Color ButtonPressedGradientEnd { get { return Szin(KnownColors.ButtonPressedGradientEnd, base.ButtonPressedGradientEnd); } }
        public override Color ButtonSelectedGradientBegin { get { return Szin(KnownColors.ButtonSelectedGradientBegin, base.ButtonSelectedGradientBegin); } }
        public override Color ButtonSelectedGradientMiddle { get { return Szin(KnownColors.ButtonSelectedGradientMiddle, base.ButtonSelectedGradientMiddle); } }
        public override Color ButtonSelectedGradientEnd { get { return Szin(KnownColors.ButtonSelectedGradientEnd, base.ButtonSelectedGradientEnd); } }
        public override Color ImageMarginGradientBegin { get { return Szin(KnownColors.ImageMarginGradientBegin, base.ImageMarginGradientBegin); } }
        public override Color ImageMarginGradientMiddle { get { return Szin(KnownColors.ImageMarginGradientMiddle, base.ImageMarginGradientMiddle); } }
        public override Color ImageMarginGradientEnd { get { return Szin(KnownColors.ImageMarginGradientEnd, base.ImageMarginGradientEnd); } }
        public override Color MenuBorder { get { return Szin(KnownColors.MenuBorder, base.MenuBorder); } }
        public override Color MenuItemPressedGradientBegin { get { return Szin(KnownColors.MenuItemPressedGradientBegin, base.MenuItemPressedGradientBegin); } }
        public override Color MenuItemPressedGradientMiddle { get { return Szin(KnownColors.MenuItemPressedGradientMiddle, base.MenuItemPressedGradientMiddle); } }
        public override Color MenuItemPressedGradientEnd { get { return Szin(KnownColors.MenuItemPressedGradientEnd, base.MenuItemPressedGradientEnd); } }
        public override Color MenuItemSelected { get { return Szin(KnownColors.MenuItemSelected, base.MenuItemSelected); } }
        public override Color MenuStripGradientBegin { get { return Szin(KnownColors.MenuStripGradientBegin, base.MenuStripGradientBegin); } }
        public override Color MenuStripGradientEnd { get { return Szin(KnownColors.MenuStripGradientEnd, base.MenuStripGradientEnd); } }
        public override Color SeparatorDark { get { return Szin(KnownColors.SeparatorDark, base.SeparatorDark); } }
        public override Color SeparatorLight { get { return Szin(KnownColors.SeparatorLight, base.SeparatorLight); } }
        public override Color ToolStripBorder { get { return Szin(KnownColors.ToolStripBorder, base.ToolStripBorder); } }
        public override Color ToolStripDropDownBackground { get { return Szin(KnownColors.ToolStripDropDownBackground, base.ToolStripDropDownBackground); } }
    }
}
