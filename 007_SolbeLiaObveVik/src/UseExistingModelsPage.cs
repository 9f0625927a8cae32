/*
 * A wizard page with the same Dependancy event and DoDependancyAction shape, whose action only
 * awaits a one-millisecond delay.
 */
using System.Threading.Tasks;
using SolbeLia.Library.Common;

namespace SolbeLia.ObveVik
{
    public class UseExistingModelsPage : ProfileWizardPage
    {
        public event DependancySelectedEventHandler Dependancy;

        public async Task DoDependancyAction(DependancyDrawingInformation DependancyDrawingInfo)
        {
            await Task.Delay(1);
        }
    }
}
