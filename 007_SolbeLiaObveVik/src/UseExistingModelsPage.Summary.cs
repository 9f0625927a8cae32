/*
 * Declares a wizard page type adding no members to ProfileWizardPage.
 */
using System.Windows;
using SolbeLia.ObveVik.SolidWorks;

namespace SolbeLia.ObveVik
{
    public class UseExistingModelsPage : ProfileWizardPage
    {
    }
}
