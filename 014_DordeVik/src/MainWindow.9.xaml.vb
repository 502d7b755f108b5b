Imports Devart.Data.MySql
Imports LicenseSpring
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.IO.Compression
Imports System.Security.Policy
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window

    '##########################################################################################################
    ' Buttons for Menu
    '##########################################################################################################

    ' Language combobox

    ' Header bar

    ' User Menu

    ' User rights

    ' After clicking on User in userlist the buttons below are filling the listviews on the right depending on Room or Box configuration



    '##########################################################################################################
    ' Room and Box selection
    '##########################################################################################################

    ' Room selection is TabItem, which gets filled with all Rooms in a Listview

    ' Box selection is TabItem, which gets filled with all Boxes in a Listview

    ' In case of selected Box this Stackpanel will be visible and get filled with a Box Listview and Add/Remove Buttons

    ' Add User from User Menu to an Box

    ' In case of selected Box a Combobox will get filled with the Box Names for selection

    ' In case of selected Room a Combobox will get filled with the Room Names for selection

    ' In case of selected Box this Listview will be filled with all Users in that Box

    ' In case of selected Room this Listview will be filled with all Users in that Room
End Class
