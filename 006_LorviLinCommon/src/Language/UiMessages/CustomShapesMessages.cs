/*
 * Holds the text for the custom shapes feature: the manager window, onboarding, deletion and
 * rename dialogs, insertion, and errors about permissions and view access. Every property is
 * get-only and is assigned in the constructor, so one instance carries one language for its whole
 * life. The constructor accepts only the exact codes "en" and "fr" and throws ArgumentException
 * for anything else. Several strings are format templates or dialog titles paired with message
 * bodies, so callers read them as title and body pairs.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Class CustomShapesMessages.
    /// </summary>
    public class CustomShapesMessages
    {
        public string CustomShapesManagerTitle { get; }

        /// <summary>
        /// The onboarding title and the subtitle below it introduce the feature when it is first
        /// used.
        /// </summary>
        public string CustomShapesOnboardingTitle { get; }

        public string CustomShapesOnboardingSubtitle { get; }
        /// <summary>
        /// This is the empty-state text for a user with no custom shapes.
        /// </summary>
        public string NoCustomShapes { get; }
        /// <summary>
        /// This is the title of the deletion confirmation dialog. The body text is the next
        /// property.
        /// </summary>
        public string ConfirmCustomShapeTitleDeletion { get; }
        /// <summary>
        /// A format string whose {0} takes the name of the shape. The name appears inside literal
        /// double quotes, escaped as \" in the code.
        /// </summary>
        public string ConfirmCustomShapeDeletion { get; }
        public string RenameCustomShapeTitle { get; }
        public string EnterNewName { get; }
        public string InsertIntoCurrentSlide { get; }
        /// <summary>
        /// This is the message for a shape shared with a team, which only an administrator may
        /// edit.
        /// </summary>
        public string TeamCustomShapeCanOnlyBeEditedByYourLorviLinAdmin { get; }
        /// <summary>
        /// These two error texts report failure to get the master view or the active slides.
        /// </summary>
        public string CannotGetMasterView { get; }
        public string CannotGetActiveSlides { get; }

        /// <summary>
        /// The add-shape dialog title and the default name for a new shape.
        /// </summary>
        public string AddCustomShapeTitle { get; }
        public string NewCustomShape { get; }

        public CustomShapesMessages(string language)
        {
            switch (language)
            {
                case "en":
                    CustomShapesManagerTitle = "Manage Custom Shapes";
                    CustomShapesOnboardingTitle = "Discover the flexibility of Custom Shapes.";
                    CustomShapesOnboardingSubtitle = "Save your Custom Shapes and insert them with a simple click.";
                    NoCustomShapes = "You currently have no custom shapes.";
                    ConfirmCustomShapeTitleDeletion = "Delete Custom Shape";
                    NewCustomShape = "New Custom Shape";
                    AddCustomShapeTitle = "Add a custom shape";
                    // Example: format it with "Logo" to get: Are you sure you want to delete
                    // custom shape "Logo"?
                    ConfirmCustomShapeDeletion = "Are you sure you want to delete custom shape \"{0}\"?";
                    RenameCustomShapeTitle = "Rename Custom Shape";
                    EnterNewName = "Please enter a new custom shape name";
                    InsertIntoCurrentSlide = "Insert into current slide";
                    TeamCustomShapeCanOnlyBeEditedByYourLorviLinAdmin = "This custom shape is shared with your team. It can only be edited by your LorviLin administrators.";
                    CannotGetMasterView = "Cannot get Master view";
                    CannotGetActiveSlides = "Cannot get active slides";
                    break;
                case "fr":
                    CustomShapesManagerTitle = "Gérer les formes personnalisées";
                    CustomShapesOnboardingTitle = "Découvrez la flexibilité des formes personnalisées.";
                    CustomShapesOnboardingSubtitle = "Enregistrez vos formes personnalisées et insérez-les d'un simple clic.";
                    NoCustomShapes = "Vous n'avez actuellement aucune forme personnalisée.";
                    ConfirmCustomShapeTitleDeletion = "Supprimer une forme personnalisée";
                    NewCustomShape = "Nouvelle forme personnalisée";
                    AddCustomShapeTitle = "Ajouter une forme personnalisée";
                    // The French template keeps the same {0} placeholder and puts a space before
                    // the question mark.
                    ConfirmCustomShapeDeletion = "Êtes-vous sûr de vouloir supprimer la forme personnalisée \"{0}\" ?";
                    EnterNewName = "Veuillez renseigner un nouveau nom pour la forme personnalisée";
                    InsertIntoCurrentSlide = "Insérer dans la diapositive courante";
                    TeamCustomShapeCanOnlyBeEditedByYourLorviLinAdmin = "Cette forme personnalisées est partagée avec votre équipe. Elle ne peut être modifiée que par votre administrateurs LorviLin.";
                    CannotGetMasterView = "Impossible de récupérer la vue de masque";
                    CannotGetActiveSlides = "Impossible de récupérer les diapositives actives";
                    break;
                default:
                    // For a null language the message reads "Unknown value null".
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }
        }
    }
}
