/*
 * Skips the offered version. It saves that version to the registry settings, then clears the
 * available update.
 */
using SolbeLia.Library;

namespace SolbeLia.ObveVik
{
    public class SkipCommand : CommandPresenterBase
    {
        AvailableUpdatePresenter _availableUpdatePresenter;

        internal SkipCommand(AvailableUpdatePresenter parent)
            : base("Modes.HomeMode.UpdateChecker.SkipCommand")
        {
            _availableUpdatePresenter = parent;
            CanExecute = true;
        }

        protected override void DoExecute(object parameter)
        {
            base.DoExecute(parameter);

            // The cast requires Settings to be a RegistrySettings. Any other type throws here,
            // before the version is saved or the update is cleared.
            RegistrySettings settings = (RegistrySettings)_availableUpdatePresenter.HomeModePresenter.HomeMode.Application.Settings;
            settings.UpdateCheckerSkipVersion = _availableUpdatePresenter.Version;

            _availableUpdatePresenter.HomeModePresenter.ClearAvailableUpdate();
        }
    }
}
