Imports System.Drawing.Imaging
