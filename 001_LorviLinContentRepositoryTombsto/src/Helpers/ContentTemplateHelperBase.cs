/*
 * Defines the shared template operations for a storage backend. A subclass supplies the template
 * loaders, a saver, a location label and the per-file delete and rename steps, and this base wraps
 * each public call with logging. Reading turns every loader into one template and sorts the result
 * by name, while saving hands the whole job to the saver. Delete and rename treat a template as a
 * group of files that share one base name, one file per extension in the fixed list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;
using LorviLin.ContentRepository.Tombstone.Helpers;
using LorviLin.ContentRepository.Tombstone.TombstoneModel;

// ReSharper disable once CheckNamespace

namespace LorviLin.ContentRepository.Tombstone.Helpers
{
    internal abstract class ContentTemplateHelperBase : IContentTemplateHelper
    {
        /// <summary>
        /// Extensions that make up one template in storage. Delete and rename visit them in this
        /// order (.bin, .js, .json, .txt), and an exception on one extension stops the later ones.
        /// </summary>
        private static readonly string[] FormatFiles = {".bin", ".js", ".json", ".txt"};

        protected abstract IEnumerable<IContentTemplateLoader> GetContentTemplateLoaders();

        protected abstract IContentTemplateSaver GetContentTemplateSaver(IContentTemplate template);

        protected abstract string GetTemplatesLocation();

        protected abstract void DeleteTemplateFileIfExists(string templateName, string templateExtension);

        protected abstract void RenameFormatFileIfExists(string formatName, string templateExtension, string newName);

        public IEnumerable<IContentTemplate> GetTemplates()
        {
            try
            {
                Log.Info($"Start GetTemplates from {GetTemplatesLocation()}");
                var result = GetContentTemplateLoaders().Select(c => c.GetContentTemplate());
                Log.Info("Finished GetTemplates");

                // Templates are ordered by Name with the default string comparer, so callers see
                // them alphabetically whatever order the loaders came in.
                return result.OrderBy(ct => ct.Name);
            }

            catch (Exception e)
            {
                Log.Error($"Failed to load templates from {GetTemplatesLocation()}: {e.Message}");
                throw e.Capture();
            }
        }

        public void SaveContentTemplate(IContentTemplate template, bool onlyShapeDataFile)
        {
            try 
            {
                GetContentTemplateSaver(template).Save(onlyShapeDataFile);
            }

            catch(Exception e)
            {
                Log.Warning($"Failed to save template {template.Name}: {e.Message}");
                throw;
            }

        }

        public void DeleteTemplate(string templateName)
        {
            try 
            {
                FormatFiles.ForEach(ext =>
                {
                    DeleteTemplateFileIfExists(templateName, ext);
                });
            }

            catch(Exception e)
            {
                Log.Warning($"Failed to delete template {templateName}: {e.Message}");
                throw;
            }
        }

        public void RenameFormat(string formatName, string newName)
        {
            try
            {
                FormatFiles.ForEach(ext =>
                {
                    RenameFormatFileIfExists(formatName, ext, newName);
                });
            }

            catch (Exception e)
            {
                Log.Warning($"Failed to rename format {formatName}: {e.Message}");
                throw;
            }
        }
    }
}
