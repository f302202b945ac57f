' Integer width constants for the tree view expander and its left margin, readable without an
' instance.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Namespace Tools.UI.WPF.Converters

Public Structure TreeViewWidthCsts
  'From theme 
  Public Const Expander As Integer = 16
  Public Const ExpanderLeftMargin As Integer = 3
End Structure
End Namespace
