/*
 * Provides the validation, status and progress text for the template wizard, filling
 * Messages.TemplateWizard and its nested WaitForm group. SetTranslations writes twenty-eight
 * entries per language. Field errors, buttons and missing-data notices come first, followed by
 * WaitForm titles, each paired with detail lines for one stage: pulling data, synchronizing the
 * library, generating text and slides, and updating pictures. Several detail lines are composite
 * format strings that take a counter and a total.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class TemplateWizardMessages
    {
        public static void SetTranslations(string language)
        {
            // Only "en" and "fr" match exactly. Other codes fall through with no default, keeping
            // earlier values.
            switch(language)
            {
                case "en":
                    // FieldCannotBeEmpty and IncorrectValue are generic validation messages with
                    // no placeholder, so they read the same for any field they are shown against.
                    Messages.TemplateWizard.FieldCannotBeEmpty = "This field cannot be empty";
                    Messages.TemplateWizard.IncorrectValue = "This value is incorrect";
                    Messages.TemplateWizard.Create = "Create";
                    Messages.TemplateWizard.Convert = "Convert";
                    Messages.TemplateWizard.PreparingGeneration = "Preparing generation";
                    Messages.TemplateWizard.MandatoryField = "* Mandatory field";
                    Messages.TemplateWizard.MissingDataInCVPartner = "Missing data in CV Partner";
                    // {0} takes the API's name, as in "Missing data in Jobs API". The French text
                    // places it after the noun, "l'API Jobs", so each language positions the
                    // placeholder to suit its own grammar.
                    Messages.TemplateWizard.MissingDataInAPI = "Missing data in {0} API";
                    Messages.TemplateWizard.MissingImage = "Image missing";
                    Messages.TemplateWizard.NoAccountInCVPartner = "No account in CV Partner";
                    // InvalidVersion takes two arguments: {0} is the required version and {1} the
                    // running one. With "5.2" and "5.0" it reads "at least 5.2, current version is
                    // 5.0". Passing only one argument makes string.Format throw FormatException
                    // when it reaches {1}.
                    Messages.TemplateWizard.InvalidVersion = "This template needs a more recent LorviLin version (at least {0}, current version is {1})";
                    // Each WaitForm title names a stage, and the Details strings after it describe
                    // steps within that stage.
                    Messages.TemplateWizard.WaitForm.TextPartGenerationTitle = "Generating text fields";
                    // The {0} / {1} pairs are a counter and a total, so 3 and 12 render "Updating
                    // slide 3 / 12". Slides, layouts and masters each get their own string.
                    Messages.TemplateWizard.WaitForm.TextPartSlideDetails = "Updating slide {0} / {1}";
                    Messages.TemplateWizard.WaitForm.TextPartLayoutDetails = "Updating layout {0} / {1}";
                    Messages.TemplateWizard.WaitForm.TextPartMasterDetails = "Updating slide master {0} / {1}";
                    Messages.TemplateWizard.WaitForm.RetrieveDataTitle = "Pulling data from external sources";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromConfigDetails = "Importing data from the template configuration";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromApiDetails = "Pulling data from web ressources";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromLibraryDetails = "Importing data from LorviLin library";
                    Messages.TemplateWizard.WaitForm.SynchronizingLibraryTitle = "Synchronizing LorviLin library";
                    // The skip message and its button go together. The button label states the
                    // consequence of skipping library synchronization: content may be out of date.
                    Messages.TemplateWizard.WaitForm.SkipLibrarySyncMessage = "Retrieving library elements is taking longer than expected.";
                    Messages.TemplateWizard.WaitForm.SkipLibrarySyncButtonText = "Skip (your content may not be up to date)";
                    Messages.TemplateWizard.WaitForm.GeneratingSlidesTitle = "Generating custom slides";
                    Messages.TemplateWizard.WaitForm.AnalysingTemplateDetails = "Analyzing template";
                    // Library slides, cloned slides and updated pictures each have their own
                    // progress line, all using {0} as the current item and {1} as the total.
                    Messages.TemplateWizard.WaitForm.ReplaceSlideFromLibraryPartsDetails = "Retrieving library slide {0} / {1}";
                    Messages.TemplateWizard.WaitForm.ReplaceSlideClonePartsDetails = "Generating slide {0} / {1}";
                    Messages.TemplateWizard.WaitForm.ReplaceShapePartsDetails = "Updating picture {0} / {1}";
                    Messages.TemplateWizard.WaitForm.CreatingPresentationTitle = "Creating presentation from template";
                    break;

                case "fr":
                    Messages.TemplateWizard.FieldCannotBeEmpty = "Ce champ ne doit pas être vide";
                    Messages.TemplateWizard.IncorrectValue = "Cette valeur est incorrecte";
                    Messages.TemplateWizard.Create = "Créer";
                    Messages.TemplateWizard.Convert = "Convertir";
                    Messages.TemplateWizard.PreparingGeneration = "Préparation de la génération";
                    Messages.TemplateWizard.MandatoryField = "* Champ obligatoire";
                    Messages.TemplateWizard.MissingDataInCVPartner = "Donnée manquante dans CV Partner";
                    Messages.TemplateWizard.MissingDataInAPI = "Donnée manquante dans l'API {0}";
                    Messages.TemplateWizard.MissingImage = "Image manquante";
                    Messages.TemplateWizard.NoAccountInCVPartner = "Pas de compte dans CV Partner";
                    Messages.TemplateWizard.InvalidVersion = "Ce template nécessite une version d'LorviLin postérieure à {0} (version actuelle\u202F: {1})";
                    Messages.TemplateWizard.WaitForm.TextPartGenerationTitle = "Génération du texte";
                    Messages.TemplateWizard.WaitForm.TextPartSlideDetails = "Mise à jour de la diapositive {0} / {1}";
                    Messages.TemplateWizard.WaitForm.TextPartLayoutDetails = "Mise à jour du calque {0} / {1}";
                    Messages.TemplateWizard.WaitForm.TextPartMasterDetails = "Mise à jour du masque {0} / {1}";
                    Messages.TemplateWizard.WaitForm.RetrieveDataTitle = "Récupération des données";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromConfigDetails = "Import de la configuration du template";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromApiDetails = "Téléchargement des données";
                    Messages.TemplateWizard.WaitForm.RetrieveDataFromLibraryDetails = "Import des données de votre bibliothèque LorviLin";
                    Messages.TemplateWizard.WaitForm.SynchronizingLibraryTitle = "Synchronisation de votre bibliothèque LorviLin";
                    Messages.TemplateWizard.WaitForm.SkipLibrarySyncMessage = "La synchronisation prend plus longtemps que prévu.";
                    Messages.TemplateWizard.WaitForm.SkipLibrarySyncButtonText = "Ignorer (votre contenu pourrait ne pas être à jour)";
                    Messages.TemplateWizard.WaitForm.GeneratingSlidesTitle = "Générations des diapositives";
                    Messages.TemplateWizard.WaitForm.AnalysingTemplateDetails = "Analyse du template";
                    Messages.TemplateWizard.WaitForm.ReplaceSlideFromLibraryPartsDetails = "Récupération des diapositives depuis la bibliothèque {0} / {1}";
                    Messages.TemplateWizard.WaitForm.ReplaceSlideClonePartsDetails = "Génération des diapositives {0} / {1}";
                    Messages.TemplateWizard.WaitForm.ReplaceShapePartsDetails = "Mise à jour de l'image {0} / {1}";
                    Messages.TemplateWizard.WaitForm.CreatingPresentationTitle = "Création de la présentation à partir du template";
                    break;
            }
        }
    }
}
