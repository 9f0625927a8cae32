/*
 * Declares an empty abstract mode presenter that combines the mode presenter base with the
 * document manager interface.
 */
using SolbeLia.Interfaces.Application;
using SolbeLia.Library.Common;
using SolbeLia.Library.Xml;
using Microsoft.Practices.Unity;

namespace SolbeLia.ObveVik
{
    public abstract class DocumentManagerModePresenter : ModePresenterBase, Interfaces.ObveVik.IDocumentManagerModePresenter
    {
    }
}
