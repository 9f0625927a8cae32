/*
 * A wizard page that offers a Dependancy event and an awaitable DoDependancyAction, whose body
 * only awaits a one-millisecond delay.
 */
using System.Threading.Tasks;
using SolbeLia.Library.Common;
using SolbeLia.Library.Application;
using SolbeLia.ObveVik.PrintGridWizard;

namespace SolbeLia.ObveVik
{
    public class SelectDrawingsPage : ProfileWizardPage
    {
        public event DependancySelectedEventHandler Dependancy;

        /// <summary>
        /// Callers can await this, and the returned task completes after the delay.
        /// </summary>
        public async Task DoDependancyAction(DependancyDrawingInformation DependancyDrawingInfo)
        {
            await Task.Delay(1);
        }
    }
}
