// Stand-in for the web-map site's own script: its dialogs (hidden until their menu item opens
// them, with a title bar that closes them) and the making of each control's client object.
(function (UI) {
    UI.dialogs = {};

    /** A dialog over the element of the control's id; what the server rendered in it goes in its body. */
    UI.DialogBase = class {
        constructor(config) {
            this.config = config;
            this.element = document.getElementById(config.id);
            this.element.classList.remove('hidden');
            this.element.classList.add('dialog');
            const title = document.createElement('div');
            title.className = 'dialog-title';
            title.textContent = config.title || '';
            const close = document.createElement('button');
            close.type = 'button';
            close.className = 'dialog-close';
            close.textContent = '\u00d7';
            close.addEventListener('click', () => this.close());
            title.appendChild(close);
            this.body = document.createElement('div');
            this.body.className = 'dialog-body';
            while (this.element.firstChild)
                this.body.appendChild(this.element.firstChild);
            this.element.append(title, this.body);
            this.element.style.display = 'none';
            UI.dialogs[config.id] = this;
        }

        open() {
            this.element.style.display = '';
            this.onOpen();
        }

        close() {
            this.element.style.display = 'none';
        }

        onOpen() {
        }
    };

    /** The control's client object: its own class where the page has its script, else a plain dialog for a dialog. */
    UI.create = function (className, config) {
        const type = className.split('.').reduce((o, name) => o && o[name], window);
        if (typeof type === 'function')
            return new type(config);
        return 'title' in config ? new UI.DialogBase(config) : null;
    };

    document.addEventListener('click', e => {
        const item = e.target.closest('a[data-dialog]');
        if (item && UI.dialogs[item.dataset.dialog]) {
            e.preventDefault();
            UI.dialogs[item.dataset.dialog].open();
        }
    });
})(['Web', 'UI'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
