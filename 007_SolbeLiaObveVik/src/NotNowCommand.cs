/*
 * Dismisses the offered update without recording anything. The command is enabled from creation,
 * and after the base execution step it tells the home mode presenter to clear the available
 * update.
 */
using SolbeLia.Library;

namespace SolbeLia.ObveVik
{
    public class NotNowCommand : CommandPresenterBase
    {
        AvailableUpdatePresenter _availableUpdatePresenter;

        internal NotNowCommand(AvailableUpdatePresenter parent)
            : base("Modes.HomeMode.UpdateChecker.NotNowCommand")
        {
            _availableUpdatePresenter = parent;
            CanExecute = true;
        }

        protected override void DoExecute(object parameter)
        {
            base.DoExecute(parameter);
            _availableUpdatePresenter.HomeModePresenter.ClearAvailableUpdate();
        }
    }
}
