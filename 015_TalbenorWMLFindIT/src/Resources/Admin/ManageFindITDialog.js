// FindIT admin: the dialog of the FindIT options; opening it tells its control to read the map's
// search configuration afresh.
(function (Admin) {
    Admin.ManageFindITDialog = class extends Talbenor.Web.UI.DialogBase {
        onOpen() {
            this.element.dispatchEvent(new CustomEvent('findit-open', { bubbles: false }));
        }
    };
})(['WML', 'FindIT', 'Controls', 'Admin'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
