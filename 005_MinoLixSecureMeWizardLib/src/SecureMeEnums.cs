/*
 * Choice lists for a project's programming language and a display language.
 */
namespace MinoLix.SecureMe.WizardLib
{
    public enum ProjectLanguageType
    {
        CSharp,
        VisualBasic
    }

    public enum GlobalLanguageType
    {
        English,
        Spanish
    }
}
