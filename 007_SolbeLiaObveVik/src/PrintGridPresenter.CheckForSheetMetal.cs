/*
 * Lets the print grid presenter have the print context check a part for sheet metal, then run a
 * hard-coded update on that part.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using SolbeLia.ObveVik.SolidWorks.UI;
using SolbeLia.ObveVik.UserInterface.Views;
using SolbeLia.ObveVik.SolidWorks;
using SolbeLia.ObveVik.SolidWorks.UI.Gui;
using SolbeLia.ObveVik.Settings;

namespace SolbeLia.ObveVik
{
    public partial class PrintGridPresenter : CheckableTableViewGridPresenter
    {
        #region private methods

        private async System.Threading.Tasks.Task CheckForSheetMetalAndHardCodedUpdate(PartInformation currentPartInfo)
        {
            // Awaited, so the context's work on the part ends before HardCodedUpdate starts on the
            // same object.
            await PartPrintContext.CheckForSheetMetalAndSetFlatsPatternFilename(currentPartInfo);
            HardCodedUpdate(currentPartInfo);
        }

        #endregion

    }
}
