/*
 * An in-memory preference store that keeps values in one dictionary keyed by dotted specifier
 * strings, shared by every hook method. SetValue adds or overwrites, Reset stores null instead of
 * removing the key, and GetValue returns null for unknown keys. The child listing and the default
 * lookup signal failure by throwing a COM exception built from an HRESULT.
 */
using System;
using System.Collections.Generic;
using AccCoreLib;
using System.Runtime.InteropServices;

namespace GARVAVIK.Services
{
    public class PreHooks : IAccPreferencesHook
    {
        Dictionary<string, object> values = new Dictionary<string, object>();

        object IAccPreferencesHook.GetChildSpecifiers(string specifier)
        {
            List<string> childs = new List<string>();
            // An empty specifier lists every non-empty key; "a.b" becomes the prefix "a.b.".
            string prefix = specifier.Length == 0 ? "" : specifier + ".";
            foreach (string child in values.Keys)
            {
                // Keys below the specifier count, nested ones too, but not a key that only
                // begins with the same text ("ab" does not list "abc"). Reset keys stay listed.
                if (child.Length > prefix.Length && child.StartsWith(prefix))
                {
                    childs.Add(child);
                }
            }
            if (childs.Count > 0)
            {
                return childs.ToArray();
            }
            else
            {
                // Finding no child throws a COM exception built from this failure HRESULT instead
                // of returning an empty array.
                Marshal.ThrowExceptionForHR(unchecked((int)0x80040203));
                return null;
            }
        }

        object IAccPreferencesHook.GetDefaultValue(string specifier)
        {
            // No defaults are kept, so every call throws this HRESULT.
            Marshal.ThrowExceptionForHR(unchecked((int)0x80040203));
            return null;
        }

        object IAccPreferencesHook.GetValue(string specifier)
        {
            // A reset key and an unknown key both read as null.
            if (values.ContainsKey(specifier)) return values[specifier];
            else return null;
        }

        void IAccPreferencesHook.Reset(string specifier)
        {
            // The key stays in the dictionary, and the indexer adds it if absent.
            values[specifier] = null;
        }

        void IAccPreferencesHook.SetValue(string specifier, object value)
        {
            if (!values.ContainsKey(specifier)) values.Add(specifier, value);
            else values[specifier] = value;
        }
    }
}
