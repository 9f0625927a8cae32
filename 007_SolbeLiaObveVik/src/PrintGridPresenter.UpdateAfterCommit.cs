/*
 * Runs two updates in order, passing both the same settings and flag.
 */
using SolbeLia.Library.Common;
using SolbeLia.Library.Controls;

namespace SolbeLia.ObveVik
{
    public partial class PrintGridPresenter : CheckableTableViewGridPresenter
    {
        private async void UpdateAfterCommit(PartSheetMetalSettings TP, bool DirectCall)
        {
            await UpdateAllAsync(TP, DirectCall);
            // Starts only after UpdateAllAsync has finished, though the async void caller does not
            // wait for either.
            HardCodedUpdate(TP, DirectCall);
        }
    }
}
