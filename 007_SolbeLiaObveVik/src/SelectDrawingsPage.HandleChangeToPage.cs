/*
 * Gives the drawing-selection wizard page a page-change handler that ignores the view model and
 * awaits an empty delegate queued on the thread pool.
 */
using System;
using System.Reactive.Linq;
using System.Reactive.Subjects;
using System.Windows;

using SolbeLia.ObveVik.Library.Settings;
using SolbeLia.ObveVik.UserInterface.ViewModels;
using SolbeLia.ObveVik.SolidWorks;
using SolbeLia.ObveVik.SolidWorks.UI.Gui;

namespace SolbeLia.ObveVik
{
    public class SelectDrawingsPage : ProfileWizardPage
    {
        protected async override System.Threading.Tasks.Task HandleChangeToPage(object viewModel)
        {
            await System.Threading.Tasks.Task.Run(() =>
            {

            });
        }
    }
}
