/*
 * Builds a new WPF Binding carrying another binding's settings, so the same configuration can be
 * attached to a further target without reusing the original Binding object.
 */
namespace LorviLin.Common.Extensions
{
    using System.Windows.Data;

    public static class DataBindingExtensions
    {
        public static Binding CloneBinding(this Binding oldBinding)
        {
            // Each setting here is copied unconditionally; reference values such as Path,
            // Converter and FallbackValue end up shared between the two bindings, not duplicated.
            var newBinding = new Binding
            {
                AsyncState = oldBinding.AsyncState,
                BindingGroupName = oldBinding.BindingGroupName,
                BindsDirectlyToSource = oldBinding.BindsDirectlyToSource,
                Converter = oldBinding.Converter,
                ConverterCulture = oldBinding.ConverterCulture,
                ConverterParameter = oldBinding.ConverterParameter,
                FallbackValue = oldBinding.FallbackValue,
                IsAsync = oldBinding.IsAsync,
                Mode = oldBinding.Mode,
                NotifyOnSourceUpdated = oldBinding.NotifyOnSourceUpdated,
                NotifyOnTargetUpdated = oldBinding.NotifyOnTargetUpdated,
                NotifyOnValidationError = oldBinding.NotifyOnValidationError,
                Path = oldBinding.Path,
                StringFormat = oldBinding.StringFormat,
                TargetNullValue = oldBinding.TargetNullValue,
                UpdateSourceExceptionFilter = oldBinding.UpdateSourceExceptionFilter,
                UpdateSourceTrigger = oldBinding.UpdateSourceTrigger,
                ValidatesOnDataErrors = oldBinding.ValidatesOnDataErrors,
                ValidatesOnExceptions = oldBinding.ValidatesOnExceptions,
                XPath = oldBinding.XPath
            };

            // WPF lets a Binding carry only one of Source, ElementName and RelativeSource and
            // throws if a second is set, so each is copied only when the old binding actually uses
            // it.
            if (oldBinding.Source != null)
            {
                newBinding.Source = oldBinding.Source;
            }

            if (oldBinding.ElementName != null)
            {
                newBinding.ElementName = oldBinding.ElementName;
            }

            if (oldBinding.RelativeSource != null)
            {
                newBinding.RelativeSource = oldBinding.RelativeSource;
            }

            return newBinding;
        }
    }
}
