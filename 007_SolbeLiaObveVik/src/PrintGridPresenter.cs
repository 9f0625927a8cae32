/*
 * Part of the print grid presenter: an asynchronous step that yields briefly and then runs
 * HardCodedUpdate.
 */
using System.Reactive.Linq;
using System.Threading.Tasks;
using SolbeLia.ObveVik.PrintGridWizard;
using SolbeLia.Library.Application;
using SolbeLia.Library.Application.PropertyGrid;

namespace SolbeLia.ObveVik
{
    public partial class PrintGridPresenter : CheckableTableViewGridPresenter
    {
        private async Task PerformPrintGridUpdate()
        {
            // Awaiting first means the caller gets back an unfinished task before the update runs.
            await Task.Delay(1);
            HardCodedUpdate();
        }
    }
}
