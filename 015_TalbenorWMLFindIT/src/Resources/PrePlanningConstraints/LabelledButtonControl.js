// FindIT: a button with a line of help beside it.
(function (FindIT) {
    FindIT.LabelledButtonControl = class {
        constructor(text, help, onClick) {
            this.element = document.createElement('div');
            this.element.className = 'findit-button';
            this.button = document.createElement('button');
            this.button.type = 'button';
            this.button.textContent = text;
            this.button.addEventListener('click', onClick);
            const label = document.createElement('span');
            label.textContent = help || '';
            this.element.append(this.button, label);
        }
    };
})(['UI', 'Extension', 'FindIT'].reduce((o, name) => o[name] = o[name] || {}, window.Talbenor = window.Talbenor || {}));
