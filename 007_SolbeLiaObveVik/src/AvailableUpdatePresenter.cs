/*
 * Presents an offered update. It holds the new version, the update address and the home mode
 * presenter that created it. The localized header and message are built once, in the constructor,
 * and are not refreshed later. Each of its three commands keeps a reference back to this presenter
 * and reads its properties when it runs.
 */
using Microsoft.Practices.Unity;
using SolbeLia.Interfaces.Application;
using SolbeLia.Library;

namespace SolbeLia.ObveVik
{
    public class AvailableUpdatePresenter : PresenterBase, IAvailableUpdatePresenter
    {
        string _updateUrl;
        HomeModePresenter _homeModePresenter;
        System.Version _version;
        string _header;
        string _message;
        NotNowCommand _notNowCommand;
        SkipCommand _skipCommand;
        UpdateCommand _updateCommand;

        internal AvailableUpdatePresenter(HomeModePresenter homeModePresenter, System.Version version, string updateUrl)
        {
            _notNowCommand = new NotNowCommand(this);
            _skipCommand = new SkipCommand(this);
            _updateCommand = new UpdateCommand(this);

            _version = version;
            _homeModePresenter = homeModePresenter;
            _updateUrl = updateUrl;
            // This must run after the fields are set, because it reads HomeModePresenter to reach
            // the Unity container and reads _version for the message.
            UpdateStrings();
        }

        public string UpdateUrl
        {
            get { return _updateUrl; }
        }

        public HomeModePresenter HomeModePresenter
        {
            get { return _homeModePresenter; }
        }

        public System.Version Version
        {
            get { return _version; }
        }

        public string Header
        {
            get { return _header; }
        }

        public string Message
        {
            get { return _message; }
        }

        public ICommandPresenter NotNowCommand
        {
            get { return _notNowCommand; }
        }

        public ICommandPresenter SkipCommand
        {
            get { return _skipCommand; }
        }

        public ICommandPresenter UpdateCommand
        {
            get { return _updateCommand; }
        }

        private void UpdateStrings()
        {
            // The translation provider is looked up through the home mode's application container
            // on each call rather than being stored.
            ITranslationProvider translationProvider = this.HomeModePresenter.HomeMode.Application.UnityContainer.Resolve<ITranslationProvider>();
            _header = translationProvider.Translate("Modes.HomeMode.UpdateChecker.Header");
            // Format argument 0 is the running application's version and argument 1 is the offered
            // one. For example, running 1.2 with 1.3 offered fills {0} with 1.2 and {1} with 1.3.
            _message = string.Format(translationProvider.Translate("Modes.HomeMode.UpdateChecker.Message"), My.MyProject.Application.Info.Version, _version);
        }
    }
}
