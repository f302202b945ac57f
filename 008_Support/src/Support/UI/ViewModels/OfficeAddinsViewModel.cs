/*
 * Builds a snapshot of the Office add-in registry keys. Create must be used, since the private
 * constructor leaves AllAddins null. It reads the registry once, then splits the keys into Excel,
 * PowerPoint and Word lists, each sorted by LoadBehaviorName.
 */
using System.Collections.ObjectModel;
using System.Linq;
using LorviLin.Common.SystemInformation;
using LorviLin.Common.SystemInformation.VSTOKeys;
using LorviLin.Common.Wpf;

namespace Support.UI.ViewModels
{
    public class OfficeAddinsViewModel : NotifyPropertyChangedBase
    {
        public static OfficeAddinsViewModel Create()
        {
            var res = new OfficeAddinsViewModel();
            res.GetOfficeAddins();
            return res;
        }

        /// <summary>
        /// Holds every key read, unfiltered, including keys for other applications;
        /// GetLorviLinRegistryKeys in MainViewModel filters it.
        /// </summary>
        public Collection<RegistryKey> AllAddins { get; private set; }
        public ObservableCollection<RegistryKey> ExcelAddins { get; private set; } = new ObservableCollection<RegistryKey>();
        public ObservableCollection<RegistryKey> PowerpointAddins { get; private set; } = new ObservableCollection<RegistryKey>();
        public ObservableCollection<RegistryKey> WordAddins { get; private set; } = new ObservableCollection<RegistryKey>();

        private OfficeAddinsViewModel()
        {
        }

        void GetOfficeAddins()
        {
            AllAddins = new RegistryKeyCollection().GetOfficeAddinsInRegistry();
            // The application names must match exactly, including case, since plain string
            // equality is used.
            ExcelAddins = new ObservableCollection<RegistryKey>(
                AllAddins.Where(x => x.OfficeApplication == "Excel").OrderBy(x => x.LoadBehaviorName));
            PowerpointAddins = new ObservableCollection<RegistryKey>(
                AllAddins.Where(x => x.OfficeApplication == "PowerPoint").OrderBy(x => x.LoadBehaviorName));
            WordAddins = new ObservableCollection<RegistryKey>(
                AllAddins.Where(x => x.OfficeApplication == "Word").OrderBy(x => x.LoadBehaviorName));
        }
    }
}
