/*
 * Opens the parent presenter's update address by starting it as a process after the base execution
 * step. Unlike the other two commands, it leaves the available update in place.
 */
using System.Diagnostics;
using SolbeLia.Library;

namespace SolbeLia.ObveVik
{
    public class UpdateCommand : CommandPresenterBase
    {
        AvailableUpdatePresenter _availableUpdatePresenter;

        internal UpdateCommand(AvailableUpdatePresenter parent)
            : base("Modes.HomeMode.UpdateChecker.UpdateCommand")
        {
            _availableUpdatePresenter = parent;
            CanExecute = true;
        }

        protected override void DoExecute(object parameter)
        {
            base.DoExecute(parameter);
            Process.Start(_availableUpdatePresenter.UpdateUrl);
        }
    }
}
